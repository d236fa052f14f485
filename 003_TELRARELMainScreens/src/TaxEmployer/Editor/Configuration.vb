' Hosts the Non-US Employer editor screen: it builds the screen's collaborators, runs the first
' display and later refreshes, and exposes the collaborators to each other through Friend
' properties. Initialise checks the TDO Submissions permission, then creates Fields,
' CustomMethods, DataBinder, BusinessLogic, Controller and View, each only if missing. Controller
' is created after Fields and BusinessLogic, which it reads. ShowScreen clears cached screen data
' and calls Refresh while IsInitialised is still False, so that first pass rebinds controls and
' runs PostInitialise; only afterwards does it set IsInitialised. A failure in these steps sets
' abort-and-close and raises a critical screen error.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.TaxEmployer.Editor
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace TaxEmployer.Editor
 Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  Property SpawnParameters As SpawnParameters

  Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

  Friend ReadOnly Property Screen
   Get
    Return MyBase.DialogForm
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
  ''' <summary>
  ''' Shadows the base Fields to return the typed Fields instance that Initialise builds.
  ''' </summary>
  Friend Shadows ReadOnly Property Fields As Fields
   Get
    Return _fields
   End Get
  End Property
  Friend ReadOnly Property IsCancelButtonActive As Boolean
   Get
    Return Screen.ActiveControl.Name = "CancelButton"
   End Get
  End Property
  Friend ReadOnly Property CustomMethods As CustomMethods
   Get
    Return _customMethods
   End Get
  End Property

  Public Overrides Sub Initialise(parameters As Interfaces.ISpawnParameters)
   Me.SpawnParameters = CType(parameters, SpawnParameters)
   ' Reset so that the Refresh called from the next ShowScreen takes the first-display path, which
   ' rebinds the controls and runs PostInitialise.
   Me.IsInitialised = False

   Me.ClearAbortAndClose()

   Me.DialogWidth = 520
   Me.DialogHeight = 516

   Me.ScreenName = "TaxEmployer.Editor"
   Me.ScreenTitle = "Non-US Employer"

   ' Only AccessDenied blocks the screen, and any other permission type continues. The early
   ' Return comes before the Try, so no collaborator is built and the Finally check does not run.
   If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
    Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen", "Initialise")
    Return
   End If

   Try
    ' Each collaborator is created only when missing, so calling Initialise again reuses the
    ' existing instances. Controller's constructor wires Fields controls to BusinessLogic
    ' handlers, so both must exist before it is created.
    If _fields Is Nothing Then
     _fields = New Fields((Me))
    End If
    If _customMethods Is Nothing Then
     _customMethods = New CustomMethods((Me))
    End If
    If _dataBinder Is Nothing Then
     _dataBinder = New DataBinder((Me))
    End If
    If _businessLogic Is Nothing Then
     _businessLogic = New BusinessLogic((Me))
    End If
    If _controller Is Nothing Then
     _controller = New Controller((Me))
    End If
    If _view Is Nothing Then
     _view = New View((Me))
    End If
    _customMethods.Initialise()

   Catch ex As Common.Structures.ScreenDataException
    ' ScreenDataException supplies its parameter text and user-facing message to abort-and-close.
    ' Any other exception is recorded with the single-argument overload.
    Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
   Catch ex As Exception
    Me.SetAbortAndClose(ex)
   Finally
    If Me.IsAbortAndClose Then
     MainForm.ScreenCriticalError(Me)
    End If
   End Try
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
   With Fields
    .DefaultCurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
    .DefaultCurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    .EmployerNameTextBox.ControlPermissions.ApplyPermissionType()
    .EmployerNameTextBox_Label.ControlPermissions.ApplyPermissionType()
    .EmployerTypeIDComboBox.ControlPermissions.ApplyPermissionType()
    .EmployerTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    .EmploymentEndDateDatePicker.ControlPermissions.ApplyPermissionType()
    .EmploymentEndDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
    .EmploymentStartDateDatePicker.ControlPermissions.ApplyPermissionType()
    .EmploymentStartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
    .OtherEmployerTypeNameTextBox.ControlPermissions.ApplyPermissionType()
    .OtherEmployerTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
    .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
    .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    .EmployerFullAddressTextBox.ControlPermissions.ApplyPermissionType()
    .EmployerFullAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
    .Main_EditEmployerAddressButton.ControlPermissions.ApplyPermissionType()
    .MainSaveButton.ControlPermissions.ApplyPermissionType()
    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
   End With
  End Sub

  Public Overrides Sub ShowScreen()
   ' Events are suppressed only while CacheItem and the three combo-box cache items are cleared.
   ' The flag is lowered before Refresh, so binding runs with events on.
   WFSV.IsSuppressEvents = True

   SCREENDATA.CacheItem = Nothing
   SCREENDATA.DefaultCurrencyIDComboBox_CACHEITEM = Nothing
   SCREENDATA.EmployerTypeIDComboBox_CACHEITEM = Nothing
   SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
   WFSV.IsSuppressEvents = False

   ' Runs while IsInitialised is still False, so this first Refresh always rebinds controls and
   ' evaluates PostInitialise.
   Refresh()

   ' Form.AcceptButton makes the Enter key click the save button's underlying control.
   DirectCast(MyBase.DialogForm, System.Windows.Forms.Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
   DataBinder.SetControlInitialValues()

   ' Set last, so later Refresh calls rebind only when the binder is dirty or SCREENDATA is
   ' invalid.
   Me.IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()
   Try


    ' Rebinds on the first display, when the binder is dirty, or when SCREENDATA is not valid;
    ' otherwise the controls keep their current values.
    If (Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid) Then
     _dataBinder.RefreshControls()
    End If

    Me.IsContentShowing = True
    If Not Me.IsInitialised Then
     Me.CustomMethodResult = _customMethods.PostInitialise


     ' A message flagged as validation is shown and the screen closes through ValidateAndClose,
     ' which skips the permission and state refresh below. Any other message is thrown as a
     ' ScreenDataException and caught below as abort-and-close.
     If Me.CustomMethodResult.HasMessage Then
      If Me.CustomMethodResult.IsValidation Then
       MessageBoxHelper.ShowOK(Me.CustomMethodResult.Message, False)
       Me.ValidateAndClose()
       Return
      Else
       Throw New Common.Structures.ScreenDataException(Me.CustomMethodResult)
      End If
     End If
    End If
    With Me
     ' Permissions, subtitle, state and focus are refreshed on every Refresh, not only the first.
     .BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)
     .Fields.HeaderPanelSubTitleLabel.Caption = .DataBinder.GetScreenSubTitle
     .BusinessLogic.RefreshState()
     .SelectInitialControl()
     If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
    End With
   Catch ex As Common.Structures.ScreenDataException
    Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
   Catch ex As Exception
    Me.SetAbortAndClose(ex)
   Finally
    ' Unlike in Initialise, the critical error is raised only when IsNotValidation also holds.
    If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
     MainForm.ScreenCriticalError(Me)
    End If
   End Try
  End Sub
  Public Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
   Return _view.CreateScreen
  End Function
  Public Overrides Sub KeyDown(key As KeyEventArgs)
   _businessLogic.KeyDown(key)
  End Sub
  Public Overrides Sub SelectInitialControl()
   If Me.InitialControl IsNot Nothing Then
    Me.InitialControl.Focus()
    Me.InitialControl.Select()
   Else
    SelectFirstControl()
   End If
  End Sub
  ''' <summary>
  ''' Walks the tab order from currentControl and recurses past any control whose TabStop is False,
  ''' with recursive steps always passing isForward True. currentIndex counts the steps taken; with
  ''' the defaults, the first call makes it 1, and if 50 candidates in a row lack TabStop, the 51st
  ''' call sees 51 &gt; 50 and returns Nothing. A Nothing from the form's own GetNextControl is
  ''' returned as it is.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
   currentIndex += 1
   If currentIndex > limit Then
    Return Nothing
   End If
   Dim control As Control = Screen.GetNextControl(currentControl, isForward)

   If control IsNot Nothing AndAlso Not control.TabStop Then
    Return GetNextControl(control, True, currentIndex, limit)
   End If
   Return control
  End Function
  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
   ' The three True arguments restrict the search to tab-stop controls, include nested controls,
   ' and wrap around at the end.
   Screen.SelectNextControl(currentControl, isForward, True, True, True)
  End Sub
  Friend Sub SelectFirstControl()
   ' Starting from the form itself selects the first tab-stop control in forward order, wrapping
   ' if needed.
   Screen.SelectNextControl(Screen, True, True, True, True)
   If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
  End Sub

 End Class 'Configuration
End Namespace 'TELRAREL.Main.Screens.TaxEmployer.Editor
