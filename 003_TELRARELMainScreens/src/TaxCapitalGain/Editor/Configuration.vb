' Sets up a fixed-size dialog for entering one capital gain: country, currency, purchase and sale
' dates and prices, share name and quantity, and a type combo. Initialise checks the user's group
' permission, then builds the collaborators, each handed this Configuration so they can reach one
' another through its properties. Controller only wires control events to BusinessLogic handlers.
' After Initialise, ShowScreen clears cached combo items, runs Refresh once while IsInitialised is
' still False, records initial values and then marks the screen initialised. State is an immutable
' set of flags.
Imports System.ComponentModel
Imports RENNONOR = TELRAREL.Common.Helpers.RENNONOR
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Connections
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Layout.Panels
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Layout.Panels

Namespace TaxCapitalGain.Editor
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ' ------------------------------------------------- Variables ---------------------------------------------------------------
    Private _view As View
    ''' <summary>
    ''' Collaborators are created lazily in Initialise and reused if Initialise runs again, so their
    ''' handlers and state persist across re-initialisation.
    ''' </summary>
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ' ------------------------------------------------- Properites --------------------------------------------------------------
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult
    ''' <summary>
    ''' Defaults: the dialog closes after a save and is not reset; these are only read outside this
    ''' file.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ' ------------------------------------------------- Common Properties -------------------------------------------------------
    Friend ReadOnly Property Screen()
      Get
        ' Declared without a type, so it returns Object and member calls on Screen are resolved at
        ' run time.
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

    ' ------------------------------------------------- Configuration settings --------------------------------------------------

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

      Me.SpawnParameters = spawnParameters
      ' Clearing the flag and any earlier abort makes the next Refresh reload the controls and run
      ' PostInitialise as on a first load.
      IsInitialised = False
      ClearAbortAndClose()
      DialogWidth = 620
      DialogHeight = 458
      ScreenName = "TaxCapitalGain.Editor"
      ScreenTitle = "Non-US Capital Gain (Non-Property)"

      ' Only an AccessDenied permission blocks the screen; any other permission type goes on to
      ' build it.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
      Else
        Try
          ' Creation order matters: Controller's constructor reads Fields and BusinessLogic
          ' through this object, so both must already be assigned. View is built last, once
          ' everything it may use exists.
          If _fields Is Nothing Then
            _fields = New Fields(Me)
          End If
          If _customMethods Is Nothing Then
            _customMethods = New CustomMethods(Me)
          End If
          If _dataBinder Is Nothing Then
            _dataBinder = New DataBinder(Me)
          End If
          If _businessLogic Is Nothing Then
            _businessLogic = New BusinessLogic(Me)
          End If
          If _controller Is Nothing Then
            _controller = New Controller(Me)
          End If
          If _view Is Nothing Then
            _view = New View(Me)
          End If

          ' Runs only after every collaborator exists, so custom setup can use any of them.
          _customMethods.Initialise()
        Catch exception As ScreenDataException
          ' A ScreenDataException passes its parameter text and user message on to the abort. Any
          ' other exception is passed on alone.
          SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage)
        Catch exception As Exception
          SetAbortAndClose(exception)
        Finally
          ' Covers an abort flagged by either catch; a user denied access never reaches this
          ' block.
          If IsAbortAndClose Then
            MainForm.ScreenCriticalError(Me)
          End If
        End Try
      End If
    End Sub

    ''' <summary>
    ''' Each input control is paired with its label so both follow the same permission. Only the
    ''' save and delete buttons are included, not the cancel button.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields
        .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
        .CountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
        .CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .PurchaseDateDatePicker.ControlPermissions.ApplyPermissionType()
        .PurchaseDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .PurchasePriceTextBox.ControlPermissions.ApplyPermissionType()
        .PurchasePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SaleDateDatePicker.ControlPermissions.ApplyPermissionType()
        .SaleDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
        .SalePriceTextBox.ControlPermissions.ApplyPermissionType()
        .SalePriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ShareNameTextBox.ControlPermissions.ApplyPermissionType()
        .ShareNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ShareQtyTextBox.ControlPermissions.ApplyPermissionType()
        .ShareQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()

        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      'Faster initial load - suppress events to child classes
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing

      SCREENDATA.CountryIDComboBox_CACHEITEM = Nothing
      SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
      SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      ' IsInitialised is still False here, so Refresh reloads the controls and runs
      ' PostInitialise. Pressing Enter then triggers save, and initial values are taken after the
      ' reload.
      Me.Refresh()
      'Set the accept button
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
      _dataBinder.SetControlInitialValues()

      ' From now on Refresh reloads controls only when the binder is dirty or the screen data is
      ' invalid.
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' For example, a later refresh with clean, valid data skips the reload and only recomputes
        ' permissions and state.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        If Not IsInitialised Then
          ' A validation message closes the screen politely. Any other message becomes an
          ' exception, which the catch below turns into an abort.
          CustomMethodResult = _customMethods.PostInitialise()
          If CustomMethodResult.HasMessage Then
            If CustomMethodResult.IsValidation Then
              MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
              ValidateAndClose()
              ' Exit Sub still runs Finally, but the IsNotValidation check there keeps this close
              ' from being reported as a critical error.
              Exit Sub
            Else
              Throw New ScreenDataException(CustomMethodResult)
            End If
          End If
        End If

        'Refresh the states of the screen
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)
        _businessLogic.RefreshState()

        SelectInitialControl()

        ' The main menu is rebuilt only when the shared helper asks for it.
        If RENNONOR.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If
      Catch exception As ScreenDataException
        SetAbortAndClose(exception, exception.Message, exception.ParameterText, exception.UserErrorMessage)
      Catch exception As Exception
        SetAbortAndClose(exception)
      Finally
        ' Validation closes are excluded, so only real failures reach the critical-error path.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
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
    ''' Walks the tab order recursively, skipping controls whose TabStop is False. currentIndex
    ''' starts at 0 and becomes 1 on the first call; each skipped control adds one. After 50 steps
    ''' it gives Nothing instead of looping forever. It does not wrap, so at the end of the tab
    ''' order it returns Nothing.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Windows.Forms.Control
      currentIndex += 1
      If currentIndex <= limit Then
        Dim nextControl As Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If (nextControl IsNot Nothing) AndAlso (Not nextControl.TabStop) Then
          Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
        Else
          Return nextControl
        End If
      End If
      Return Nothing
    End Function
    Friend Sub SelectNextControl(ByVal currentControl As Windows.Forms.Control, ByVal isForward As Boolean)
      ' Unlike GetNextControl, this wraps around and descends into nested containers, moving focus
      ' only to tab-stop controls.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstControl()
      ' Starting from the form itself selects the first tab-stop control in the whole dialog.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      ' A text box that gains focus this way gets its selection reset.
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

  End Class

  ''' <summary>
  ''' An immutable value: the five flags are set only through the constructor, and a default State
  ''' has all of them False.
  ''' </summary>
  Public Structure State

    Private _Add As Boolean
    Private _Edit As Boolean
    Private _InclSpouse_IsNo As Boolean
    Private _TaxReturnStatusID_IsFinal As Boolean
    Private _VersionNoEquals1 As Boolean

    ReadOnly Property Add As Boolean
      Get
        Return _Add
      End Get
    End Property
    ReadOnly Property Edit As Boolean
      Get
        Return _Edit
      End Get
    End Property
    ReadOnly Property InclSpouse_IsNo As Boolean
      Get
        Return _InclSpouse_IsNo
      End Get
    End Property
    ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
      Get
        Return _TaxReturnStatusID_IsFinal
      End Get
    End Property
    ReadOnly Property VersionNoEquals1 As Boolean
      Get
        Return _VersionNoEquals1
      End Get
    End Property

    ''' <summary>
    ''' Parameters share the property names; the fields carry the underscore prefix to keep the
    ''' assignments distinct.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal InclSpouse_IsNo As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNoEquals1 As Boolean)
      _Add = Add
      _Edit = Edit
      _InclSpouse_IsNo = InclSpouse_IsNo
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
      _VersionNoEquals1 = VersionNoEquals1
    End Sub
  End Structure

  ''' <summary>
  ''' Built once per Configuration in Initialise. No handler is ever removed, so each control keeps
  ''' calling the same BusinessLogic instance for its lifetime.
  ''' </summary>
  Public Class Controller
    Public Sub New(ByVal config As Configuration)
      With config
        ' The click handlers for delete, save and cancel come first. Value-change handlers then
        ' cover every editable control that ApplyInitialPermissions also covers.
        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        AddHandler .Fields.CountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountryIDComboBox_SelectedValueChanged
        AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
        AddHandler .Fields.PurchaseDateDatePicker.ValueChanged, AddressOf .BusinessLogic.PurchaseDateDatePicker_ValueChanged
        AddHandler .Fields.PurchasePriceTextBox.TextChanged, AddressOf .BusinessLogic.PurchasePriceTextBox_TextChanged
        AddHandler .Fields.SaleDateDatePicker.ValueChanged, AddressOf .BusinessLogic.SaleDateDatePicker_ValueChanged
        AddHandler .Fields.SalePriceTextBox.TextChanged, AddressOf .BusinessLogic.SalePriceTextBox_TextChanged
        AddHandler .Fields.ShareNameTextBox.TextChanged, AddressOf .BusinessLogic.ShareNameTextBox_TextChanged
        AddHandler .Fields.ShareQtyTextBox.TextChanged, AddressOf .BusinessLogic.ShareQtyTextBox_TextChanged
        AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
      End With
    End Sub
  End Class
End Namespace
