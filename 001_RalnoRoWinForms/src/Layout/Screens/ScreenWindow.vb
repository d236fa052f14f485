Namespace Layout.Screens
''' <summary>
''' Hosts a docked (non-dialog) screen in the main form's screen dock and forwards its keys to the
''' Configuration, as DialogForm does for dialogs.
''' </summary>
Public Class ScreenWindow : Inherits UserControl
    Public ScreenPanel As Panels.LayoutPanel
    Public Configuration As WinForms.Base.Configuration
    ''' <summary>What the screen was opened with (OpenScreen compares it).</summary>
    Public SpawnParameters As Interfaces.ISpawnParameters
    Public Sub New(configuration As WinForms.Base.Configuration, screenPanel As Panels.LayoutPanel)
        Me.Configuration = configuration
        Me.ScreenPanel = screenPanel
        Me.Dock = DockStyle.Fill
        Me.Padding = New Padding(0)
        Me.Margin = New Padding(0)
        Me.Font = New Font("Tahoma", 8.25F)
        If screenPanel IsNot Nothing Then
            Me.Controls.Add(screenPanel)
        End If
    End Sub
    ''' <summary>
    ''' The same keys as DialogForm: F1 to F12, Alt+L/F/C/S and Ctrl with CloseTabKeys.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Dim keyCode As Keys = keyData And Keys.KeyCode
        Dim isAlt As Boolean = (keyData And Keys.Alt) = Keys.Alt
        Dim isControl As Boolean = (keyData And Keys.Control) = Keys.Control
        If Configuration IsNot Nothing AndAlso (
            (keyCode >= Keys.F1 AndAlso keyCode <= Keys.F12) _
            OrElse (isAlt AndAlso (keyCode = Keys.L OrElse keyCode = Keys.F OrElse keyCode = Keys.C OrElse keyCode = Keys.S)) _
            OrElse (isControl AndAlso keyCode = Settings.WFSV.CloseTabKeys)) Then
            Dim e As New KeyEventArgs(keyData)
            Configuration.KeyDown(e)
            If e.Handled Then Return True
            ' A close key the screen does not take closes its tab.
            If isControl AndAlso keyCode = Settings.WFSV.CloseTabKeys AndAlso Base.App.MainForm IsNot Nothing Then
                Base.App.MainForm.CloseScreen(Configuration)
                Return True
            End If
        End If
        ' Keys the screen leaves go on to the main form (e.g. the menus' shortcuts).
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
End Namespace
