' Drives an editor screen for IRA contributions. Initialise checks a permission, then builds the
' screen's helper objects, each given this instance, and runs the custom-method setup. ShowScreen
' clears cached data with events suppressed, refreshes, wires the save button as the accept button
' and loads initial values. Refresh reloads controls only when needed, then refreshes grids,
' permissions and state. Errors in Initialise and Refresh set the abort-and-close flag, which is
' then reported to the main form.
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_IRAAccount.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration
    ''' <summary>
    ''' Helpers are created in Initialise only when still Nothing, so a later Initialise call reuses
    ''' the same instances and whatever state they hold.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As TELRAREL.Common.Structures.ICustomMethodResult

    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set
            _SpawnParameters = Value
        End Set
    End Property

    Friend Property CustomMethodResult() As TELRAREL.Common.Structures.ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(value As TELRAREL.Common.Structures.ICustomMethodResult)
            _CustomMethodResult = value
        End Set
    End Property

    ''' <summary>
    ''' ShowScreen sets this back to False each time the screen is shown.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = False
    Friend Property IsResetOnSave As Boolean = False
    Friend ReadOnly Property Screen() As Object
        Get
            Return DialogForm
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    Friend ReadOnly Property Fields() As Fields
        Get
            Return _fields
        End Get
    End Property

    ''' <summary>
    ''' Compares by name, so this is True only when the focused control is named exactly
    ''' "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        ' Cleared first so that the Refresh reached through ShowScreen reloads every control even
        ' when the binder is not dirty.
        IsInitialised = False

        ' Clears any abort left from an earlier run, so the Finally block below reacts only to
        ' failures from this call.
        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 525

        ScreenName = "TaxReturn_IRAAccount.Editor"
        ScreenTitle = "IRA Contributions"
        ' A permission type of 3 for this group leads to AccessDenied, and the method returns
        ' before any helper is built.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = 3 Then
            AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
            Exit Sub
        End If

        Try
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            _customMethods.Initialise()

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Runs on success as well, but reports to the main form only when an abort was set.
            If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        Dim f As Fields = Fields

        f.IRAAccountYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        f.IRAAccountYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        f.Main_AddTaxIRAContributionButton.ControlPermissions.ApplyPermissionType()
        f.MainSaveButton.ControlPermissions.ApplyPermissionType()

    End Sub

    Public Overrides Sub ShowScreen()
        ' Events are suppressed while caches and the grid are cleared, so those changes do not
        ' fire handlers against stale data.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.IRAAccountYNAnswerIDComboBox_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False
        Refresh()

        ' Pressing Enter in the dialog activates the save button.
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

        DataBinder.SetControlInitialValues()
        IsCloseOnSave = False

        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' After ShowScreen, IsInitialised is False, so controls always reload; once
            ' initialised, a clean and valid screen keeps its current values.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If

            ' The flag is set just before its test, so the grids are refreshed on every call.
            IsContentShowing = True

            If IsContentShowing Then
                _businessLogic.RefreshGrids_MainTab()
            End If

            ' A grid refresh that set the abort flag stops here, before permissions and state are
            ' refreshed.
            If IsAbortAndClose Then Exit Sub

            _businessLogic.Main_RefreshControlPermissions()

            _businessLogic.RefreshState()
            SelectInitialControl()

            If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Unlike Initialise, the report also requires IsNotValidation.
            If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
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
    ''' Walks the tab order recursively, skipping controls whose TabStop is False. Each call adds
    ''' one to currentIndex: starting from 0, the first call uses 1, and the call that reaches 51
    ''' returns Nothing, so at most 50 lookups are made. This cap ends the walk when no reachable
    ''' control has a tab stop. Nothing is also returned when the form has no next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1

        If currentIndex > limit Then
            Return Nothing
        End If

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
            Return GetNextControl(nextControl, isForward, currentIndex, limit)
        Else
            Return nextControl
        End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' With wrap set, moving past the last control continues from the first.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects the first tab-stop control in tab order.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        ' When that first control is a non-masked text box, its selection is also reset.
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

End Class
End Namespace
