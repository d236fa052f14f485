' Sets up the Team Leave editor dialog and owns the objects that run it. Initialise checks the
' user's permission, then creates Fields, DataBinder, BusinessLogic, Controller and View in that
' order, each handed this configuration. ShowScreen clears cached screen data with events
' suppressed, then refreshes, sets the default button and initial values, and only then marks the
' screen initialised. Refresh reloads controls only when needed, then reapplies permissions, state
' and focus. Errors in Initialise and Refresh go through SetAbortAndClose and are reported to the
' main form's critical-error handler.
Imports System.Reflection

Namespace TeamLeave.Editor

Partial Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region "Variables"

  ''' <summary>
  ''' Each collaborator is built only when still Nothing, so calling Initialise again keeps the
  ''' existing instances.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  Private _SpawnParameters As SpawnParameters

  ''' <summary>
  ''' The constructor sets these to close the dialog after saving and not reset it.
  ''' </summary>
  Private _IsCloseOnSave As Boolean
  Private _IsResetOnSave As Boolean
#End Region

#Region "Constructor"
  Public Sub New()
    IsCloseOnSave = True
    IsResetOnSave = False
  End Sub
#End Region

#Region "Properties"
  Public Property SpawnParameters() As SpawnParameters
    Get
      Return _SpawnParameters
    End Get
    Set(ByVal Value As SpawnParameters)
      _SpawnParameters = Value
    End Set
  End Property

  Friend Property IsCloseOnSave() As Boolean
    Get
      Return _IsCloseOnSave
    End Get
    Set(ByVal value As Boolean)
      _IsCloseOnSave = value
    End Set
  End Property

  Friend Property IsResetOnSave() As Boolean
    Get
      Return _IsResetOnSave
    End Get
    Set(ByVal Value As Boolean)
      _IsResetOnSave = Value
    End Set
  End Property

  ''' <summary>
  ''' Returned as Object, so ActiveControl, GetNextControl and SelectNextControl used through it are
  ''' late-bound and resolved at run time.
  ''' </summary>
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

  Friend Shadows ReadOnly Property Fields() As Fields
    Get
      Return _fields
    End Get
  End Property

  ''' <summary>
  ''' Matches by control name, so only a focused control named exactly "CancelButton" counts.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region

#Region "Methods"

  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = spawnParameters

    ' Cleared first so the Refresh in ShowScreen reloads controls, and any abort left from an
    ' earlier run is reset before new work starts.
    IsInitialised = False
    ClearAbortAndClose()

    DialogWidth = 470
    DialogHeight = 429
    ScreenName = "TeamLeave.Editor"
    ScreenTitle = "Team Leave"

    ' A denied user leaves here before any collaborator is created.
    If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Team Leave") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      AccessDenied(String.Format(My.Resources.AccessDenied_Log_Message, "Team Leave"),
                   My.Resources.AccessDenied_Display_Message,
                   MethodBase.GetCurrentMethod.Name)
      Exit Sub
    End If

    Try
      ' Order matters: Controller attaches handlers to Fields controls and BusinessLogic methods,
      ' so both must exist before it is built.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)
    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, CallerMemberName:=MethodBase.GetCurrentMethod.Name)
    Catch ex2 As Exception
      SetAbortAndClose(ex2, CallerMemberName:=MethodBase.GetCurrentMethod.Name)
    Finally
      ' Runs after either catch, so any abort set above is reported to the main form.
      If IsAbortAndClose Then
        Main.MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      Call .LeaveTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      Call .LeaveTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      Call .LeaveYearComboBox.ControlPermissions.ApplyPermissionType()
      Call .LeaveYearComboBox_Label.ControlPermissions.ApplyPermissionType()
      Call .NoOfHoursTextBox.ControlPermissions.ApplyPermissionType()
      Call .NoOfHoursTextBox_Label.ControlPermissions.ApplyPermissionType()
      Call .RequestDateDatePicker.ControlPermissions.ApplyPermissionType()
      Call .RequestDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      Call .TeamMemberUIDComboBox.ControlPermissions.ApplyPermissionType()
      Call .TeamMemberUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      Call .TeamHolidayIDComboBox.ControlPermissions.ApplyPermissionType()
      Call .TeamHolidayIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      Call .FromDateDatePicker.ControlPermissions.ApplyPermissionType()
      Call .FromDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      Call .ToDateDatePicker.ControlPermissions.ApplyPermissionType()
      Call .ToDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      Call .MainSaveButton.ControlPermissions.ApplyPermissionType()
      Call .MainDeleteButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()
    ' Events are suppressed while the cached items are cleared, so the clearing does not fire
    ' control handlers.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing 'Ensure spawn is not 'cached'

    SCREENDATA.LeaveTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.LeaveYearComboBox_CACHEITEM = Nothing
    SCREENDATA.TeamMemberUIDComboBox_CACHEITEM = Nothing
    SCREENDATA.TeamHolidayIDComboBox_CACHEITEM = Nothing

    WFSV.IsSuppressEvents = False

    ' IsInitialised is still False here, so this first Refresh always reloads the controls.
    Refresh()
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

    DataBinder.SetControlInitialValues()

    IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      ' Controls are reloaded on first show, when the binder is dirty, or when the screen data is
      ' invalid; otherwise the current values are kept.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
        _dataBinder.RefreshControls()
      End If

      'NB: Set child aliases IsContentShowing
      IsContentShowing = True
      Call _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Show)
      Call _businessLogic.RefreshState()
      SelectInitialControl()
      If Common.Helpers.RENNONOR.IsRefreshMenuCount Then Call Main.MainForm.RefreshMenuItems()
    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, CallerMemberName:=MethodBase.GetCurrentMethod.Name)
    Catch ex2 As Exception
      SetAbortAndClose(ex2, CallerMemberName:=MethodBase.GetCurrentMethod.Name)
    Finally
      ' Unlike Initialise, the error is reported only when IsNotValidation also holds.
      If IsAbortAndClose AndAlso IsNotValidation Then
        Main.MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
    Call _businessLogic.KeyDown(key)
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
  ''' Finds the next control with TabStop set by recursing one step at a time from the control just
  ''' found. currentIndex counts the steps; with the default limit of 50, the 51st step returns
  ''' Nothing. The result is also Nothing when the form reports no next control.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then
      Return Nothing
    End If

    Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
      Return GetNextControl(currentControl:=nextControl, isForward:=True, currentIndex:=currentIndex, limit:=limit)
    End If

    Return nextControl
  End Function

  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    ' Only tab stops are considered, nested controls are included, and the search wraps past the
    ' last control.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects its first tab stop. A NonMaskedTextBox that receives
    ' focus then has its selection reset.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub
#End Region

End Class
End Namespace
