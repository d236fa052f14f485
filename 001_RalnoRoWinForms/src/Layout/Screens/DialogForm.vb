' Shows a screen's LayoutPanel in a fixed-size dialog with no close button and forwards function
' keys and shortcuts to its Configuration. FitToView grows the locked size when the laid-out view
' overflows it, as measured recursively by ViewLack. On Shown the initial control is selected and
' PostShowScreen runs; closing logs the event, deregisters the dialog from MainForm and tells the
' Configuration.
Imports RalnoRo.WinForms.Base
Namespace Layout.Screens
Public Class DialogForm : Inherits BaseForm
    Public ScreenPanel As Panels.LayoutPanel
    Public Configuration As WinForms.Base.Configuration
    Public Sub New(width As Integer, height As Integer)
        Me.Icon = MainForm.DialogIcon
        Me.KeyPreview = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MinimizeBox = False
        Me.MaximizeBox = False

        ' With no active form the test is Nothing, which If treats as False, so the dialog leaves
        ' the taskbar only when a visible form is active.
        If Form.ActiveForm?.Visible Then
            Me.ShowInTaskbar = False
        End If

        Me.FormElement.TitleBar.CloseButton.Visibility = Telerik.WinControls.ElementVisibility.Hidden
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.BackColor = SystemColors.ControlLightLight
        Me.Text = Settings.WFSV.AppTitle
        Me.Height = height
        Me.Width = width
        Me.MaximumSize = Me.Size
        ' Equal minimum and maximum lock the size, which is why FitToView clears both before
        ' resizing.
        Me.MinimumSize = Me.Size
    End Sub
    ''' <summary>
    ''' Grows the dialog by what its view lacks, so that no field or button of a view laid out
    ''' wider or taller than the dialog's size falls outside it. A view that fits keeps the size.
    ''' </summary>
    Public Sub FitToView()
        ' The window's borders are known once it has a handle.
        If Not IsHandleCreated Then CreateHandle()
        PerformLayout()
        Dim lack As Size = ViewLack(ScreenPanel)
        ' ViewLack starts from zero and only takes maxima, so neither part is ever negative and a
        ' view that fits exits here.
        If lack.Width <= 0 AndAlso lack.Height <= 0 Then Exit Sub
        Me.MaximumSize = Size.Empty
        Me.MinimumSize = Size.Empty
        ' Example: a lack of 30 by 0 widens the dialog by 30 pixels, keeps its height, and the new
        ' size is locked again.
        Me.Size += New Size(Math.Max(lack.Width, 0), Math.Max(lack.Height, 0))
        Me.MaximumSize = Me.Size
        Me.MinimumSize = Me.Size
    End Sub
    ''' <summary>How far the layout panels under the control reach past the panels that hold them.</summary>
    Private Shared Function ViewLack(parent As Control) As Size
        Dim lack As Size = Size.Empty
        If parent Is Nothing Then Return lack
        For Each child As Control In parent.Controls
            ' Only layout panels and panels are measured and descended into; other controls are
            ' neither counted nor searched.
            If TypeOf child Is Panels.LayoutPanel OrElse TypeOf child Is Panels.Panel Then
                Dim childLack As Size = ViewLack(child)
                ' A child's overflow is its right edge plus the parent's right padding minus the
                ' parent's client width: client 400, padding 5 and right edge 420 give 25.
                lack = New Size(Math.Max(lack.Width, Math.Max(childLack.Width, child.Right + parent.Padding.Right - parent.ClientSize.Width)),
                                Math.Max(lack.Height, Math.Max(childLack.Height, child.Bottom + parent.Padding.Bottom - parent.ClientSize.Height)))
            End If
        Next
        Return lack
    End Function
    Protected Sub Form_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        If Configuration IsNot Nothing Then
            Configuration.SelectInitialControl()
            Configuration.PostShowScreen()
        End If
    End Sub
    Private Sub Dialog_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' And binds tighter than Or, so each letter pairs with Alt and the close-tab keys with
        ' Control, while any function key passes with or without modifiers.
        If e.KeyCode = Keys.F1 _
        Or e.KeyCode = Keys.F2 _
        Or e.KeyCode = Keys.F3 _
        Or e.KeyCode = Keys.F4 _
        Or e.KeyCode = Keys.F5 _
        Or e.KeyCode = Keys.F6 _
        Or e.KeyCode = Keys.F7 _
        Or e.KeyCode = Keys.F8 _
        Or e.KeyCode = Keys.F9 _
        Or e.KeyCode = Keys.F10 _
        Or e.KeyCode = Keys.F11 _
        Or e.KeyCode = Keys.F12 _
        Or e.KeyCode = Keys.L And e.Alt _
        Or e.KeyCode = Keys.F And e.Alt _
        Or e.KeyCode = Keys.C And e.Alt _
        Or e.KeyCode = Keys.S And e.Alt _
        Or e.KeyCode = Settings.WFSV.CloseTabKeys And e.Control Then
            PassThroughKeyDown(e)
        End If
    End Sub
    Public Sub PassThroughKeyDown(keyEventArgs As KeyEventArgs)
        Configuration.KeyDown(keyEventArgs)
        ' Handled is set after Configuration has processed the key, so the focused control does
        ' not also act on it; KeyPreview lets the form see it first.
        keyEventArgs.Handled = True
    End Sub
    Private Sub Dialog_FormClosed() Handles Me.FormClosed
        Settings.WFSV.LogUserActivity.Invoke(String.Format("{0} Dialog Closed", Configuration.FullName))
        MainForm.DeregisterOpenDialog()
        Configuration.ScreenClosed()
    End Sub
End Class
End Namespace
