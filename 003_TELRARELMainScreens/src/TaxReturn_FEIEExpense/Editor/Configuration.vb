' Sets up and drives the foreign housing expenses editor dialog. Initialise checks the user's
' permission, sizes and titles the dialog, and then builds the helper objects, each of which
' receives this configuration and reaches the others through the Friend properties below.
' ShowScreen clears cached data and the grid, then calls Refresh, which reloads the controls when
' needed and refreshes the grid, permissions, state and focus. Errors in Initialise and Refresh go
' to SetAbortAndClose, and MainForm is told when the screen must close.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_FEIEExpense.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    Public Overloads Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        ' The cast sits outside the Try, so a parameter object of another type fails here and goes
        ' back to the caller rather than to SetAbortAndClose.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' With IsInitialised False, the first Refresh always reloads the controls, whatever the
        ' dirty and valid flags say.
        IsInitialised = False

        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 425
        ScreenName = "TaxReturn_FEIEExpense.Editor"
        ScreenTitle = "Foreign Housing Expenses"

        Dim accessName = "TDO Submissions"
        Dim securityGroupAccess As RalnoRo.WinForms.Security.PermissionType = WFSV.CurrentUser.SecurityContext.GetPermissionType(accessName, False)
        If securityGroupAccess = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            Dim accessDeniedMessage = String.Format("User has Access Denied permission for {0} Security Group", accessName)
            Dim userMessage = "You do not have permission to access to this screen"

            AccessDenied(accessDeniedMessage, userMessage)
            ' Leaving here means no helpers are built, so the helper fields stay Nothing.
            Exit Sub
        End If

        Try
            ' Each helper is created only when missing, so a repeated Initialise reuses the
            ' existing ones instead of building them again.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            ' Controller's constructor reads Fields and BusinessLogic, so both must exist before
            ' this line.
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
            ' This runs last, once every helper it might use has been built.
            _customMethods.Initialise()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .FEIEExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            .FEIEExpenseYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_AddTaxExpense_FEIEExpenseButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' The flag is on only while cached items and grid rows are cleared, so Refresh runs with
        ' it off.
        WFSV.IsSuppressEvents = True

        SCREENDATA.CacheItem = Nothing
        SCREENDATA.FEIEExpenseYNAnswerIDComboBox_CACHEITEM = Nothing
        TaxExpense_FEIEGrid_DATA.CacheItem = Nothing
        Fields.TaxExpense_FEIEGrid.Clear()

        WFSV.IsSuppressEvents = False
        ' Update screen content to match current data.
        Refresh()

        ' Pressing Enter in the dialog now clicks the save button.
        CType(DialogForm, System.Windows.Forms.Form).AcceptButton = Fields.MainSaveButton.ButtonControl
        DataBinder.SetControlInitialValues()
        IsCloseOnSave = False
        ' Later Refresh calls skip RefreshControls unless the binder is dirty or SCREENDATA is
        ' invalid.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' For example, once the screen is shown with clean, valid data, the controls are not
            ' reloaded, but the grid below is still refreshed.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            ' The flag is set just before it is tested, so the grid refresh runs on every call.
            IsContentShowing = True
            If IsContentShowing Then
                _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            End If

            ' If the grid refresh triggered an abort, permissions, state and focus are skipped,
            ' and the Finally still reports the error.
            If IsAbortAndClose Then
                Exit Sub
            End If

            _businessLogic.Main_RefreshControlPermissions()

            _businessLogic.RefreshState()

            SelectInitialControl()

            If Helpers.RENNONOR.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            SetAbortAndClose(ex)

        Finally
            ' Unlike Initialise, an abort is only reported to MainForm when IsNotValidation is
            ' also true.
            If IsAbortAndClose AndAlso IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub


    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub


    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' Walks forward or back from currentControl, skipping controls whose TabStop is False by
    ''' calling itself. For example, with the default limit of 50, the 51st step returns Nothing. It
    ''' also returns Nothing when the form has no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim ctl As Control = currentControl

        ' Screen is typed Object, so this call is bound at run time against the dialog form.
        ctl = CType(Screen.GetNextControl(currentControl, isForward), Control)
        If ctl IsNot Nothing AndAlso Not ctl.TabStop Then ctl = GetNextControl(ctl, isForward, currentIndex, limit)
        Return ctl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' The flags are tabStopOnly, nested and wrap, so selection skips non-tab-stop controls,
        ' enters containers and wraps around at the end.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab-stop control.
        Screen.SelectNextControl(Screen, True, True, True, True)

        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

    Friend ReadOnly Property Screen As Object
        Get
            Return DialogForm
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    Friend ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control is named "CancelButton".
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult

    Friend Property IsCloseOnSave As Boolean = False
    Friend Property IsResetOnSave As Boolean = False

End Class
End Namespace
