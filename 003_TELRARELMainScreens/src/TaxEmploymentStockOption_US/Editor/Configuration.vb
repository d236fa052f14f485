Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxEmploymentStockOption_US.Editor
  ''' <summary>
  ''' Builds the editor's parts, checks access and drives the show and refresh cycle of the screen.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"
    ''' <summary>
    ''' These parts are created only when still Nothing, so they survive repeated Initialise calls,
    ''' and the Controller's handlers are attached only once.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Set from the argument of Initialise by DirectCast, which runs before the Try block, so an
    ''' argument of another type throws straight to the caller.
    ''' </summary>
    Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult

    ''' <summary>
    ''' Default is to close on save and not to reset.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed As Object, so calls made through Screen, such as ActiveControl, GetNextControl and
    ''' SelectNextControl, are resolved at run time against DialogForm.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return DialogForm
      End Get
    End Property

#End Region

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

    ''' <summary>
    ''' Casts the base class's _fields, which is Nothing until Initialise has created it.
    ''' </summary>
    Friend ReadOnly Property Fields As Fields
      Get
        Return DirectCast(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' True only when the focused control's Name is exactly "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      ' The cast comes first, so the parameters are stored even if access is denied below.
      Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
      ' Refresh treats the next load as a first load, and an earlier abort does not carry over.
      IsInitialised = False
      ClearAbortAndClose()

      ' Dialog size and names are set before the access check, so AccessDenied runs with them
      ' already in place.
      DialogWidth = 590
      DialogHeight = 464
      ScreenName = "TaxEmploymentStockOption_US.Editor"
      ScreenTitle = "US Employment Equity-based Compensation"

      ' A denied user leaves at Exit Sub before any part is constructed, so on a first call
      ' Fields, DataBinder, BusinessLogic, Controller and View stay Nothing.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If

      ' Any failure while building the parts is recorded through SetAbortAndClose instead of being
      ' thrown. A ScreenDataException also passes its parameter text and the message meant for the
      ' user.
      Try
        ' The Controller wires handlers to Fields and BusinessLogic, so both exist before it.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)
      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' The Finally runs on success too, but raises the critical error only when an abort was
        ' recorded.
        If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' Covers each field label and input plus Save and Delete; Cancel and the header labels are not
    ''' in this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .CompensationTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .EmployerNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ExerciseDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .ExercisePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .GrantDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .GrantPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .NoOfSharesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .OtherCompensationTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .VestDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        .CompensationTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .EmployerNameTextBox.ControlPermissions.ApplyPermissionType()
        .ExerciseDateDatePicker.ControlPermissions.ApplyPermissionType()
        .ExercisePriceTextBox.ControlPermissions.ApplyPermissionType()
        .GrantDateDatePicker.ControlPermissions.ApplyPermissionType()
        .GrantPriceTextBox.ControlPermissions.ApplyPermissionType()
        .NoOfSharesTextBox.ControlPermissions.ApplyPermissionType()
        .OtherCompensationTypeNameTextBox.ControlPermissions.ApplyPermissionType()
        .VestDateDatePicker.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' Events are suppressed only around the cache reset and switched back on before Refresh.
      WFSV.IsSuppressEvents = True
      ' Cached items of an earlier showing are dropped, so this one fetches fresh data.
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.CompensationTypeIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      ' Refresh runs while IsInitialised is still False, so this first pass always reloads the
      ' controls.
      Refresh()

      ' Pressing Enter in the dialog triggers Save.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      ' Called after Refresh has filled the controls.
      _dataBinder.SetControlInitialValues()
      ' From here on, Refresh reloads the controls only when the binder is dirty or SCREENDATA is
      ' not valid.
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' For example, once initialised, with a clean binder and valid data, the reload is
        ' skipped, but permissions, state and focus are still refreshed below.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          _dataBinder.RefreshControls()
        End If

        ' Set even when the reload above recorded an abort; the check on the next line then skips
        ' the permission, state and focus steps.
        IsContentShowing = True
        If IsAbortAndClose Then Exit Sub
        ' Permissions are applied before RefreshState, so the state step runs against controls
        ' whose permissions are already current.
        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refreshing)
        _businessLogic.RefreshState()
        SelectInitialControl()
        ' The main menu is refreshed only when the RENNONOR flag asks for it.
        If RENNONOR.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Validation failures do not raise a critical screen error.
        If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      ' Returns a new layout tree each time, built around the same Fields controls.
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      ' Key handling lives in BusinessLogic.
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      ' Focus goes to InitialControl when one is set; otherwise to the first tab-stop control.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Skips controls without TabStop; gives up after limit steps.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      ' The count goes up by one on each step. With the default limit of 50, the 50th control
      ' skipped for having no TabStop makes the next call return Nothing, which bounds the
      ' recursion depth.
      currentIndex += 1
      If currentIndex > limit Then Return Nothing
      ' A Nothing from the form, meaning no further control in that direction, is returned as is.
      Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then Return GetNextControl(nextControl, isForward, currentIndex, limit)
      Return nextControl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Unlike GetNextControl, this moves focus, wraps at the ends and takes only tab stops.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself selects its first tab-stop control, including those nested
      ' in containers.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

  End Class

End Namespace
