' Sets up and drives a dialog editor for a non-US tax payment or refund record. Initialise checks
' the user's permission, then builds the helper objects (fields, custom methods, data binder,
' business logic, controller, view), each given this configuration so they reach one another
' through its properties. ShowScreen clears cached combo-box items, refreshes the controls and
' records their initial values, and Refresh runs post-initialise logic on the first pass before
' recomputing permissions and state. Controller attaches button and field change events to
' business-logic handlers. Failures go through SetAbortAndClose and a critical-error report to the
' main form.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.Interfaces
Imports TELRAREL.DTO.DTOs

Namespace TaxPayment_NonUS.Editor
Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration


	'******************************************************************************************************************
	'DECLARATIONS AND PROPERTIES
	'******************************************************************************************************************

#Region " Declarations "

	''' <summary>
	''' Each helper is built only while still Nothing, so a repeat Initialise on this instance
	''' reuses the same objects.
	''' </summary>
	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller
	Private _customMethods As CustomMethods
#End Region

#Region " Properties "
	Public Property SpawnParameters As SpawnParameters

	Friend Property CustomMethodResult As ICustomMethodResult

    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False
    ''' <summary>
    ''' DialogForm is returned as Object, so calls through Screen, such as ActiveControl and
    ''' GetNextControl, are late-bound and resolved at run time.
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
	''' Compares by control name, so it only works while the cancel control's Name is exactly
	''' "CancelButton".
	''' </summary>
	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
            Return (Screen.ActiveControl.Name = "CancelButton")
		End Get
	End Property

	Friend ReadOnly Property CustomMethods As CustomMethods
		Get
			Return _customMethods
		End Get
	End Property

#End Region


	'******************************************************************************************************************
	'INITIALISATION
	'******************************************************************************************************************

#Region " Initialisation "

	Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
		Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
		' Clearing IsInitialised makes the next Refresh take its first-pass branch again.
		IsInitialised = False
		ClearAbortAndClose()
		DialogWidth = 420
		DialogHeight = 400
		ScreenName = "TaxPayment_NonUS.Editor"
        ScreenTitle = "Non-US Tax Payment or Refund"

		' Runs before any helper is built, so on NotAccessible the method returns with the helpers
		' left as they were.
		If WFSV.CurrentUser.SecurityContext.GetPermissionType("TDO Submissions", False) = PermissionType.NotAccessible Then
			AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "TDO Submissions"), "You do not have permission to access to this screen")
			Return
		End If

		Try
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
			' Controller must follow Fields and BusinessLogic, because its constructor reads both
			' to attach handlers; building it earlier would dereference Nothing.
			If _controller Is Nothing Then
				_controller = New Controller(Me)
			End If
			If _view Is Nothing Then
				_view = New View(Me)
			End If

			' Called only after every helper exists, so custom initialisation can reach any of
			' them through this configuration.
			_customMethods.Initialise()

		Catch See As ScreenDataException
            SetAbortAndClose(See, See.Message, See.ParameterText, See.UserErrorMessage)
        Catch e As Exception
            SetAbortAndClose(e)
        Finally
            ' Runs on success too, reporting a critical error only if an abort flag was set.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

	''' <summary>
	''' Applies stored permissions to each input and its label, plus the save and delete buttons;
	''' the cancel button is not included.
	''' </summary>
	Public Overrides Sub ApplyInitialPermissions()
		With Fields
			.CountryIDComboBox.ControlPermissions.ApplyPermissionType()
			.CountryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
			.CurrencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.TaxAmtTextBox.ControlPermissions.ApplyPermissionType()
			.TaxAmtTextBox_Label.ControlPermissions.ApplyPermissionType()
			.TaxDateDatePicker.ControlPermissions.ApplyPermissionType()
			.TaxDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
			.TaxPaymentTypeIDComboBox.ControlPermissions.ApplyPermissionType()
			.TaxPaymentTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.TaxTypeIDComboBox.ControlPermissions.ApplyPermissionType()
			.TaxTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
			.TSJTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.MainSaveButton.ControlPermissions.ApplyPermissionType()
			.MainDeleteButton.ControlPermissions.ApplyPermissionType()
		End With
	End Sub

	Public Overrides Sub ShowScreen()
		' The suppress flag stays raised only while the cached items are cleared and is lowered
		' before Refresh runs.
		WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.CountryIDComboBox_CACHEITEM = Nothing
        SCREENDATA.CurrencyIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TaxPaymentTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TaxTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.TSJTypeIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False
        Refresh()
		' Makes the Enter key press the save button, as a WinForms AcceptButton does.
		DirectCast(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
		DataBinder.SetControlInitialValues()
		' Set only after Refresh and SetControlInitialValues, so the Refresh above takes the
		' first-pass branch and runs PostInitialise.
		IsInitialised = True
	End Sub

	Public Overrides Sub Refresh()
		Try
            ' Controls reload on the first pass, when the binder is dirty, or when SCREENDATA is
            ' invalid; an initialised, clean, valid screen keeps its current control contents.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                _dataBinder.RefreshControls()
            End If
            IsContentShowing = True
			If Not IsInitialised Then
				' A validation message shows an OK box and closes the screen, returning before
				' permissions and state are refreshed; any other message is thrown and handled by
				' the catch below.
				CustomMethodResult = _customMethods.PostInitialise()
				If CustomMethodResult.HasMessage Then
					If CustomMethodResult.IsValidation Then
						MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
						ValidateAndClose()
						Return
					Else
						Throw New ScreenDataException(CustomMethodResult)
					End If
				End If
			End If
            ' Permissions are recomputed before the state refresh, and the initial control is
            ' selected only after both.
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)
            _businessLogic.RefreshState()
            SelectInitialControl()
            If RENNONOR.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
        Catch See As ScreenDataException
            SetAbortAndClose(See, See.Message, See.ParameterText, See.UserErrorMessage)
        Catch e As Exception
            SetAbortAndClose(e)
        Finally
            ' A close caused by a validation result does not count as a critical error.
            If IsAbortAndClose AndAlso IsNotValidation Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try
	End Sub
#End Region


	'******************************************************************************************************************
	'VIEW
	'******************************************************************************************************************

#Region " View "

	Public Overrides Function GetScreenView() As LayoutPanel
		Return _view.CreateScreen()
	End Function
#End Region


	'******************************************************************************************************************
	'EVENT HANDLERS (KEYBOARD AND MOUSE EVENTS)
	'******************************************************************************************************************

#Region " Event Handlers "

	Public Overrides Sub KeyDown(key As KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub
#End Region


	'******************************************************************************************************************
	'BUSINESS METHODS
	'******************************************************************************************************************
#Region " Business Methods "

	Public Overrides Sub SelectInitialControl()
		' A preset InitialControl gets focus and selection; otherwise the first tab stop is
		' chosen.
		If InitialControl IsNot Nothing Then
			InitialControl.Focus
			InitialControl.[Select]
		Else
			SelectFirstControl
		End If
	End Sub

	''' <summary>
	''' Recurses past controls whose TabStop is False, counting calls; with the default limit of 50,
	''' the 51st nested call returns Nothing, so at most 50 lookups happen. A Nothing result from
	''' the form is returned as is.
	''' </summary>
	Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
		currentIndex = currentIndex + 1
		If currentIndex > limit Then Return Nothing
		Dim ctl As Control = Screen.GetNextControl(currentControl, isForward)
		If ctl IsNot Nothing AndAlso Not ctl.TabStop Then Return GetNextControl(ctl, isForward, currentIndex, limit)
		Return ctl
	End Function

	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
		' Arguments follow the WinForms SelectNextControl order: forward direction, tab stops
		' only, nested children included, and wrap at the end.
		Screen.SelectNextControl(currentControl, isForward, True, True, True)
	End Sub
	Friend Sub SelectFirstControl()
		' Starting from the form itself selects the first tab stop in forward order; a
		' NonMaskedTextBox that takes focus then has its selection reset.
		Screen.SelectNextControl(Screen, True, True, True, True)
		If TypeOf (Screen.ActiveControl) Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
	End Sub
#End Region


End Class

''' <summary>
''' Immutable set of five flags; the constructor writes the read-only auto-property backing fields
''' directly.
''' </summary>
Public Structure State
	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property Edit As Boolean
	Public ReadOnly Property InclSpouse_IsNo As Boolean
	Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
	Public ReadOnly Property VersionNoEquals1 As Boolean

	Public Sub New(Add As Boolean, Edit As Boolean, InclSpouse_IsNo As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNoEquals1 As Boolean)
		_Add = Add
		_Edit = Edit
		_InclSpouse_IsNo = InclSpouse_IsNo
		_TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
		_VersionNoEquals1 = VersionNoEquals1
	End Sub


End Structure

''' <summary>
''' Only the constructor does work: it attaches every handler once, so each Controller instance adds
''' one subscription per event.
''' </summary>
Public Class Controller
	Public Sub New(config As Configuration)
		With config
			AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.CountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountryIDComboBox_SelectedValueChanged
			AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
            ' The cast exposes TextChanged on the decimal masked text box and throws if the field
            ' holds another control type.
            AddHandler DirectCast(.Fields.TaxAmtTextBox, MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.TaxAmtTextBox_TextChanged
            ' The full library name is needed because System.Windows.Forms also defines
            ' DateTimePicker and both namespaces are imported.
            AddHandler DirectCast(.Fields.TaxDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.TaxDateDatePicker_ValueChanged
            AddHandler .Fields.TaxPaymentTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxPaymentTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.TaxTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged

		End With
	End Sub
End Class
End Namespace
