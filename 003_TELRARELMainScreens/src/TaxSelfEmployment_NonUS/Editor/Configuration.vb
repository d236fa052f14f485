' Runs the editor dialog for one non-US self-employment income record. Initialise builds the
' screen's helpers once, in a fixed order. ShowScreen then clears cached combo selections and
' calls Refresh. On the first showing, Refresh rebinds the controls, runs the post-initialise
' checks, and reapplies permissions, state and focus. Controller attaches control events to
' BusinessLogic handlers, and State carries a fixed set of flags. Any failure is routed through
' SetAbortAndClose and MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels.Lists
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Menus

Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Structures.Lists

Imports TELRAREL.Common.Enumerations
Imports TELRAREL.Common.Helpers

Imports TELRAREL.Main.Screens.TaxSelfEmployment_NonUS.BO

Namespace TaxSelfEmployment_NonUS.Editor


''' <summary>
''' Central object for the screen: every helper gets this instance in its constructor and reaches
''' the others through the Friend properties below.
''' </summary>
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region " Variables "
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  ''' <summary>
  ''' Building the Controller is what attaches the event handlers, and this field holds that
  ''' instance for the life of the screen.
  ''' </summary>
  Private _controller As Controller
  Private _customMethods As CustomMethods
#End Region


#Region " Properties "
  Public Property SpawnParameters As SpawnParameters

  Friend Property CustomMethodResult As ICustomMethodResult
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

  ''' <summary>
  ''' The property has no As clause, so it is typed Object and calls such as Screen.ActiveControl
  ''' are resolved late, at run time.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get
      Return Me.DialogForm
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
  ''' True only when the focused control's Name is exactly "CancelButton". This depends on the
  ''' screen having an active control when it is read.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Me.Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property
  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property
#End Region

#Region " Methods "
#Region " CORE WINDOW CONTROL "
  ''' <summary>
  ''' Sets the dialog size to 720 by 835 and names the screen. It then builds the helpers only if
  ''' the user is not denied the "TDO Submissions" permission.
  ''' </summary>
  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
    Me.SpawnParameters = spawnParameters

    ' Clearing this flag makes the next Refresh take its first-show branch, which rebinds the
    ' controls and runs PostInitialise.
    Me.IsInitialised = False
    Me.ClearAbortAndClose()
    Me.DialogWidth = 720
    Me.DialogHeight = 835

    Me.ScreenName = "TaxSelfEmployment_NonUS.Editor"
    Me.ScreenTitle = "Non-US Self-Employment Income"

    If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions") = PermissionType.AccessDenied Then
      ' On this path no helper is built, so nothing else on the screen should be used.
      Me.AccessDenied($"User has Access Denied permission for TDO Submissions Security Group", "You do not have permission to access to this screen")
    Else
      Try

        ' The order matters. Controller's constructor reads config.Fields and
        ' config.BusinessLogic, so both must already exist. The Is Nothing guards mean a second
        ' Initialise reuses the existing instances, so handlers are not attached twice.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        ' Runs only after every helper exists, because it receives this Configuration and may
        ' reach any of them.
        _customMethods.Initialise()

      Catch ex As ScreenDataException
        Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        Me.SetAbortAndClose(ex)
      Finally
        ' The Finally block runs after either catch, so the critical-error report is raised
        ' exactly when an abort was recorded.
        If Me.IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Each listed control and its label applies its own permission type. Refresh later reapplies
  ''' permissions through BusinessLogic.Main_RefreshControlPermissions.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .BusinessActivityAreaIDComboBox.ControlPermissions.ApplyPermissionType()
      .BusinessActivityAreaIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .BusinessNameTextBox.ControlPermissions.ApplyPermissionType()
      .BusinessNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .BusinessSqFtTextBox.ControlPermissions.ApplyPermissionType()
      .BusinessSqFtTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
      .ExchangeRateTextBox.ControlPermissions.ApplyPermissionType()
      .ExchangeRateTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ExchangeRate1TextBox.ControlPermissions.ApplyPermissionType()
      .ExchangeRate1TextBox_Label.ControlPermissions.ApplyPermissionType()
      .ExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .ExpenseYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .HomeSqFtTextBox.ControlPermissions.ApplyPermissionType()
      .HomeSqFtTextBox_Label.ControlPermissions.ApplyPermissionType()
      .IncomeTextBox.ControlPermissions.ApplyPermissionType()
      .IncomeTextBox_Label.ControlPermissions.ApplyPermissionType()
      .LocalTaxTextBox.ControlPermissions.ApplyPermissionType()
      .LocalTaxTextBox_Label.ControlPermissions.ApplyPermissionType()
      .LocalTaxYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .LocalTaxYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .NotesTextBox.ControlPermissions.ApplyPermissionType()
      .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
      .OtherBusinessActivityNameTextBox.ControlPermissions.ApplyPermissionType()
      .OtherBusinessActivityNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .PriorYearIncomeUSDTextBox.ControlPermissions.ApplyPermissionType()
      .PriorYearIncomeUSDTextBox_Label.ControlPermissions.ApplyPermissionType()
      .StartDateDatePicker.ControlPermissions.ApplyPermissionType()
      .StartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .USDIncomeTextBox.ControlPermissions.ApplyPermissionType()
      .USDIncomeTextBox_Label.ControlPermissions.ApplyPermissionType()
      .USDLocalTaxTextBox.ControlPermissions.ApplyPermissionType()
      .USDLocalTaxTextBox_Label.ControlPermissions.ApplyPermissionType()
      .UsedHomeYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
      .UsedHomeYNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .BusinessActivityIDComboBox.ControlPermissions.ApplyPermissionType()
      .BusinessActivityIDComboBox_Label.ControlPermissions.ApplyPermissionType()

      .CurrencyCodeTextBox.ControlPermissions.ApplyPermissionType()
      .FullAddressTextBox.ControlPermissions.ApplyPermissionType()
      .FullAddressTextBox_Label.ControlPermissions.ApplyPermissionType()

      .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .MainDeleteButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()
    ' Events are suppressed while the cached combo items are cleared, so clearing them does not
    ' trigger the SelectedValueChanged handlers wired by Controller.
    WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.BusinessActivityAreaIDComboBox_CACHEITEM = Nothing
    SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
    SCREENDATA.ExpenseYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.LocalTaxYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.UsedHomeYNAnswerIDComboBox_CACHEITEM = Nothing
    SCREENDATA.BusinessActivityIDComboBox_CACHEITEM = Nothing
    WFSV.IsSuppressEvents = False

    ' IsInitialised is still False here, so this Refresh does the full rebind and runs
    ' PostInitialise.
    Refresh()

    ' Makes Enter trigger the Save button.
    Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl

    Me.DataBinder.SetControlInitialValues()

    ' Set last, so every later Refresh skips the first-show work and rebinds only when the data is
    ' dirty or invalid.
    Me.IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      ' The controls are rebound when the screen is new, has unsaved changes, or holds data that
      ' fails IsValid. For example, after the first show with clean, valid data this step is
      ' skipped.
      If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()

      Me.IsContentShowing = True

      If Not Me.IsInitialised Then
        ' A result with a message is handled in one of two ways. A validation result shows an OK
        ' box and closes the screen. Any other message is thrown and caught below as a
        ' ScreenDataException.
        Me.CustomMethodResult = _customMethods.PostInitialise()
        If Me.CustomMethodResult.HasMessage Then
          If Me.CustomMethodResult.IsValidation Then
            MessageBoxHelper.ShowOK(Me.CustomMethodResult.Message)
            Me.ValidateAndClose()
            ' Exit Sub still runs the Finally block. The critical-error report there also requires
            ' IsNotValidation.
            Exit Sub
          Else
            Throw New ScreenDataException(Me.CustomMethodResult)
          End If
        End If
      End If

      ' Permissions are refreshed before the state and the focus, so SelectInitialControl acts on
      ' the controls' current enabled and visible settings.
      _businessLogic.Main_RefreshControlPermissions()

      Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
      _businessLogic.RefreshState()

      SelectInitialControl()

      'Must refresh the Menu Item Counts to check/uncheck
      If RENNONOR.IsRefreshMenuCount Then
        My.Forms.MainForm.RefreshMenuItems()
      End If
    Catch ex As ScreenDataException
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(ex)
    Finally
      If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
        My.Forms.MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Delegates to the View, which builds the layout panel hosting the Fields controls.
  ''' </summary>
  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function

  ''' <summary>
  ''' Key handling lives entirely in BusinessLogic.
  ''' </summary>
  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    ' Focus and Select are both called on the chosen control. With no InitialControl, the first
    ' tab stop is used instead.
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub
#End Region

#Region " MISC "
  ''' <summary>
  ''' Gets the next control in the forms current tab order. The next control depends on if the forward parameter is true or not.
  ''' </summary>
  ''' <param name="currentControl">The control to start with</param>
  ''' <param name="isForward">True to get the next control in the cache (based on tab index), false to get the previous control</param>
  ''' <returns>The next control to be selected</returns>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
    ' Each recursive call raises currentIndex by one. With the default limit of 50, the call that
    ' would be the 51st step returns Nothing instead of walking further.
    currentIndex += 1
    If currentIndex > limit Then Return Nothing

    ' The form's GetNextControl follows tab order and returns Nothing past the last control in
    ' that direction. Containers are included, hence the TabStop check below.
    Dim ctl As Control = Me.Screen.GetNextControl(currentControl, isForward)
    ' Controls that cannot take a tab stop are skipped by recursing from them, carrying the
    ' counter along.
    If ctl IsNot Nothing AndAlso Not ctl.TabStop Then Return GetNextControl(ctl, isForward, currentIndex, limit)

    Return ctl
  End Function
  ''' <summary>
  ''' ShortCut for the SelectNextControl(), applies the next control as active based on the tab order
  ''' </summary>
  ''' <param name="currentControl">The control to start with</param>
  ''' <param name="isForward">True to get the next control in the cache (based on tab index), false to get the previous control</param>
  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' The three True arguments mean only tab stops, search into nested containers, and wrap from
    ' the end back to the start.
    Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
  End Sub
  ''' <summary>
  ''' Gets the first control in the forms current tab order and applies it as active
  ''' </summary>
  Friend Sub SelectFirstControl()
    ' Starting the search from the form itself selects the first tab stop on the screen.
    Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
    ' A NonMaskedTextBox that gains focus this way has its text selection reset.
    If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
  End Sub

#End Region
#End Region

End Class

''' <summary>
''' Holds an immutable set of condition flags, fixed when the State is constructed. The paired
''' VersionNo flags are passed separately, and the constructor does not check that they agree.
''' </summary>
Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property HasProformaData As Boolean
  Public ReadOnly Property InclSpouse_IsNo As Boolean
  Public ReadOnly Property LocalTaxYNAnswerID_IsNotYes As Boolean
  Public ReadOnly Property UsedHomeYNAnswerIDComboBox_IsNotYes As Boolean
  Public ReadOnly Property VersionNo_GreaterThanOrEqualTo4 As Boolean
  Public ReadOnly Property VersionNo_LessThan4 As Boolean
  Public ReadOnly Property VersionNoEquals1 As Boolean
  Public Sub New(
     Add As Boolean,
     Edit As Boolean,
     HasProformaData As Boolean,
     InclSpouse_IsNo As Boolean,
     LocalTaxYNAnswerID_IsNotYes As Boolean,
     UsedHomeYNAnswerIDComboBox_IsNotYes As Boolean,
     VersionNo_GreaterThanOrEqualTo4 As Boolean,
     VersionNo_LessThan4 As Boolean,
     VersionNoEquals1 As Boolean)

    Me.Add = Add
    Me.Edit = Edit
    Me.HasProformaData = HasProformaData
    Me.InclSpouse_IsNo = InclSpouse_IsNo
    Me.LocalTaxYNAnswerID_IsNotYes = LocalTaxYNAnswerID_IsNotYes
    Me.UsedHomeYNAnswerIDComboBox_IsNotYes = UsedHomeYNAnswerIDComboBox_IsNotYes
    Me.VersionNo_GreaterThanOrEqualTo4 = VersionNo_GreaterThanOrEqualTo4
    Me.VersionNo_LessThan4 = VersionNo_LessThan4
    Me.VersionNoEquals1 = VersionNoEquals1
  End Sub

End Structure


''' <summary>
''' Has no members beyond its constructor; its whole job is to attach control events to handlers.
''' </summary>
Public Class Controller

  ''' <summary>
  ''' Needs config.Fields and config.BusinessLogic to be already built, as Initialise ensures. The
  ''' handlers are added and never removed here, so each new Controller adds another set.
  ''' </summary>
  Public Sub New(config As Configuration)

    With config
      AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click
      AddHandler .Fields.BusinessActivityAreaIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BusinessActivityAreaIDComboBox_SelectedValueChanged
      AddHandler .Fields.BusinessNameTextBox.TextChanged, AddressOf .BusinessLogic.BusinessNameTextBox_TextChanged
      AddHandler .Fields.BusinessSqFtTextBox.TextChanged, AddressOf .BusinessLogic.BusinessSqFtTextBox_TextChanged
      AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
      AddHandler .Fields.ExpenseYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExpenseYNAnswerIDComboBox_SelectedValueChanged
      AddHandler .Fields.HomeSqFtTextBox.TextChanged, AddressOf .BusinessLogic.HomeSqFtTextBox_TextChanged
      AddHandler .Fields.IncomeTextBox.TextChanged, AddressOf .BusinessLogic.IncomeTextBox_TextChanged
      AddHandler .Fields.LocalTaxTextBox.TextChanged, AddressOf .BusinessLogic.LocalTaxTextBox_TextChanged

      ' Validated fires once focus leaves the box after validation succeeds. This handler
      ' therefore runs per completed edit, while the TextChanged handler above runs on every text
      ' change.
      AddHandler .Fields.LocalTaxTextBox.Validated, AddressOf .BusinessLogic.LocalTaxTextBox_Validated
      AddHandler .Fields.LocalTaxYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocalTaxYNAnswerIDComboBox_SelectedValueChanged
      AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
      AddHandler .Fields.OtherBusinessActivityNameTextBox.TextChanged, AddressOf .BusinessLogic.OtherBusinessActivityNameTextBox_TextChanged
      AddHandler .Fields.StartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.StartDateDatePicker_ValueChanged
      AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
      AddHandler .Fields.UsedHomeYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UsedHomeYNAnswerIDComboBox_SelectedValueChanged
      AddHandler .Fields.BusinessActivityIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BusinessActivityIDComboBox_SelectedValueChanged
    End With
  End Sub

End Class

End Namespace
