' Sets up and drives the team leave approval editor dialog. It is the hub that Fields, DataBinder,
' BusinessLogic, Controller and View each receive in their constructors and use to reach one
' another. Initialise checks the leave approval permission and then creates those helpers once;
' ShowScreen clears the cached row and calls Refresh, which reloads the controls through
' DataBinder and then has BusinessLogic reapply permissions, state and the traffic light. Failures
' in either step go through SetAbortAndClose, and an aborted screen is reported to MainForm as a
' critical error. The IsInitialised flag, cleared in Initialise and set at the end of ShowScreen,
' decides whether Refresh reloads data.
Imports System.Windows.Forms
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace TeamLeave_Approval.Editor

  Public Class Configuration

    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _SpawnParameters As SpawnParameters
    Private _IsCloseOnSave As Boolean
    Private _IsResetOnSave As Boolean

    ''' <summary>
    ''' By default the dialog closes after a successful save and is not reset.
    ''' </summary>
    Public Sub New()
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    Friend Property IsCloseOnSave As Boolean
      Get
        Return _IsCloseOnSave
      End Get
      Set(value As Boolean)
        _IsCloseOnSave = value
      End Set

    End Property

    Friend Property IsResetOnSave As Boolean
      Get
        Return _IsResetOnSave
      End Get
      Set(value As Boolean)
        _IsResetOnSave = value
      End Set

    End Property


    ''' <summary>
    ''' Screen is typed Object, so its ActiveControl, GetNextControl and SelectNextControl calls in
    ''' this class are bound late at run time.
    ''' </summary>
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
        Return _fields
      End Get
    End Property


    ''' <summary>
    ''' True only while the focused control's Name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return (Screen.ActiveControl.Name = "CancelButton")
      End Get
    End Property


    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

      ' Stored first so DataBinder.RefreshControls can later read TeamLeaveID from it.
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' Cleared so the next Refresh reloads the controls and DataBinder resets the fields from the
      ' spawn parameters; ClearAbortAndClose drops any abort state left from an earlier run.
      IsInitialised = False

      ClearAbortAndClose()

      DialogWidth = 690
      DialogHeight = 603
      ScreenName = "TeamLeave_Approval.Editor"

      ScreenTitle = "Team Leave Approval"

      ' Access Denied returns here, before any helper object is built on this call.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Leave Approval") = PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Leave Approval"), "You do not have permission to access to this screen", "Initialise")
        Return
      End If

      Try

        ' Each helper is built only if it is missing, so a repeated Initialise reuses the existing
        ' ones. Controller must come after Fields and BusinessLogic, because its constructor hooks
        ' the save and cancel button Click events in Fields to BusinessLogic methods.
        If _fields Is Nothing Then _fields = New Fields(Me)

        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

        If _controller Is Nothing Then _controller = New Controller(Me)

        If _view Is Nothing Then _view = New View(Me)

      Catch cde As ScreenDataException

        ' Screen data errors pass their own message, parameter text and user-facing message, while
        ' any other exception passes only itself and the method name.
        SetAbortAndClose(cde, cde.Message, cde.ParameterText, cde.UserErrorMessage, , , NameOf(Initialise))

      Catch ex As Exception

        SetAbortAndClose(ex, , , , , , NameOf(Initialise))

      Finally
        ' Runs on success and failure alike, and only an abort recorded above escalates to
        ' MainForm.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub


    Public Overrides Sub ApplyInitialPermissions()

      ' Every textbox and its label, plus the save button, apply their permission type; a control
      ' added to Fields needs its own line here to get the same treatment.
      Dim F = Fields

      F.ApprovedLeaveDaysTextBox.ControlPermissions.ApplyPermissionType()
      F.ApprovedLeaveDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.ApprovedLeaveToDateDaysTextBox.ControlPermissions.ApplyPermissionType()
      F.ApprovedLeaveToDateDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.ApprovedSickDaysTextBox.ControlPermissions.ApplyPermissionType()
      F.ApprovedSickDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.LeaveAllowanceTextBox.ControlPermissions.ApplyPermissionType()
      F.LeaveAllowanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.LeaveTypeNameTextBox.ControlPermissions.ApplyPermissionType()
      F.LeaveTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.LeaveYearTextBox.ControlPermissions.ApplyPermissionType()
      F.LeaveYearTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.RemainingLeaveAllowanceTextBox.ControlPermissions.ApplyPermissionType()
      F.RemainingLeaveAllowanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.RemainingLeaveToDateAllowanceTextBox.ControlPermissions.ApplyPermissionType()
      F.RemainingLeaveToDateAllowanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.RemainingSickLeaveAllowanceTextBox.ControlPermissions.ApplyPermissionType()
      F.RemainingSickLeaveAllowanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.SickLeaveAllowanceTextBox.ControlPermissions.ApplyPermissionType()
      F.SickLeaveAllowanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.TeamHolidayAllowanceTextBox.ControlPermissions.ApplyPermissionType()
      F.TeamHolidayAllowanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.TeamLeaveTextTextBox.ControlPermissions.ApplyPermissionType()
      F.TeamLeaveTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.TotalLeaveAllowanceTextBox.ControlPermissions.ApplyPermissionType()
      F.TotalLeaveAllowanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.TotalLeaveToDateAllowanceTextBox.ControlPermissions.ApplyPermissionType()
      F.TotalLeaveToDateAllowanceTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.WarningTextTextBox.ControlPermissions.ApplyPermissionType()
      F.WarningTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.WorkingDayCountTextBox.ControlPermissions.ApplyPermissionType()
      F.WorkingDayCountTextBox_Label.ControlPermissions.ApplyPermissionType()
      F.MainSaveButton.ControlPermissions.ApplyPermissionType()
    End Sub


    Public Overrides Sub ShowScreen()
      ' Events are suppressed while the cached row is cleared so that no handler reacts to the
      ' change.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      WFSV.IsSuppressEvents = False

      ' IsInitialised is still False from Initialise, so this Refresh always reloads the controls.
      Refresh()

      ' Pressing Enter on the form now triggers the save button, which is captioned Approve.
      DirectCast(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
      Fields.MainSaveButton.Caption = "Approve"
      DataBinder.SetControlInitialValues()
      ' Set last, so that later Refresh calls reload data only when DataBinder is dirty or
      ' SCREENDATA is invalid.
      IsInitialised = True

    End Sub


    Public Overrides Sub Refresh()

      Try
        ' Example: after ShowScreen, with IsDirty False and SCREENDATA valid, the condition is
        ' False, so only the permissions, subtitle, state and traffic light are refreshed.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()

        IsContentShowing = True

        _businessLogic.Main_RefreshControlPermissions()

        ' Must follow RefreshControls, which sets the display name that the subtitle is read from.
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

        _businessLogic.RefreshState()

        SelectInitialControl()

        _businessLogic.ApplyTrafficLight()

        If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch cde As ScreenDataException

        SetAbortAndClose(cde, cde.Message, cde.ParameterText, cde.UserErrorMessage, , , NameOf(Refresh))

      Catch ex As Exception

        SetAbortAndClose(ex, , , , , , NameOf(Refresh))

      Finally
        ' Unlike Initialise, an abort caused by a validation failure does not escalate to a
        ' critical error.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub


    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub


    Public Overrides Sub SelectInitialControl()

      ' Focuses InitialControl when one is set; otherwise it falls back to the first tab stop.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If

    End Sub


    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

      ' currentIndex counts the recursion depth; with the default limit of 50, the 51st step
      ' returns Nothing, which ends a run through controls that are not tab stops.
      currentIndex += 1

      If currentIndex > limit Then Return Nothing

      Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      ' A control whose TabStop is False is skipped by recursing from it, and the recursion always
      ' steps forward, whatever isForward was on the first call.
      If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
        Return GetNextControl(nextControl, True, currentIndex, limit)
      Else
        Return nextControl
      End If

    End Function


    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub


    Friend Sub SelectFirstControl()

      ' Starting from the form itself with wrap on selects the first tab-stop control in tab
      ' order, searching nested containers too.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      ' A NonMaskedTextBox has its selection reset after it receives focus.
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
        DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If

    End Sub



  End Class

End Namespace
