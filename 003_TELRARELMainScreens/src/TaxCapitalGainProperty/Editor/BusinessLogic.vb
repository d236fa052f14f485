' Runs an editor dialog for one property-sale record: it reacts to control events, keeps dependent
' inputs consistent and decides which controls and buttons the user may use. A handler that
' changes a value marks the DataBinder dirty and calls Main_RefreshControlPermissions, which asks
' Main_IsValid whether the record is complete before showing Save. Handlers whose value gates
' other inputs also clear those inputs and call RefreshState. RefreshState builds a State snapshot
' through GetState, resets each control's permissions, applies read-only or invisible rules and
' pushes them to the controls. Everything is shared through the Configuration passed to the
' constructor.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL

Namespace TaxCapitalGainProperty.Editor

''' <summary>
''' Holds no record data of its own; every value it reads or writes lives in the shared
''' configuration's Fields, DataBinder and dialog objects.
''' </summary>
Public Class BusinessLogic

#Region "Common Variables"

	''' <summary>
	''' Set once by the constructor and used by every member to reach the fields, the data binder,
	''' the dialog form, spawn parameters and the abort flag.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	
	''' <summary>
	''' The current State structure
	''' </summary>
	''' <remarks></remarks>
	Private _currentState As State

#End Region

#Region "State"

	''' <summary>
	''' The public getter for CurrentState
	''' </summary>
	''' <value></value>
	''' <remarks></remarks>
	Friend ReadOnly Property CurrentState() As State
		Get
			' Returns whatever RefreshState last computed; before the first RefreshState call it
			' holds the field's default value.
			Return _currentState
		End Get
	End Property

#End Region

#Region "Constructors"


	Public Sub New(ByVal config As Configuration)
		' Only stores the configuration, so nothing is derived here; CurrentState is not
		' meaningful until RefreshState has run.
		_cfg = config
	End Sub

#End Region

#Region "Main Methods"

	'-----------------------------------------------------------------------
	'Edit Property Address Button
	'-----------------------------------------------------------------------

	Public Sub MAIN_EDITPROPERTYADDRESSBUTTON_Click(sender As Object, e As System.EventArgs)

		With _cfg.Fields

			'Edit Property Address
			Dim editForm = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Address.Editor.Configuration), New Address.Editor.SpawnParameters With {.AddressID = _cfg.Fields.PropertyAddressID})
			' The fields are read back from the address editor so its chosen AddressID can be
			' copied once the dialog returns.
			Dim addressFields = CType(editForm.Fields, Address.Editor.Fields)

			' Any result other than Cancel is treated as acceptance, so the new address ID is
			' taken on OK and on any other non-cancel result.
			If editForm.Result <> System.Windows.Forms.DialogResult.Cancel Then

				.PropertyAddressID = addressFields.AddressID
				' Called directly after the ID is assigned so IsUS and the full-address text are
				' reloaded and RefreshState reapplies the US-dependent read-only rule for the
				' mortgage origination date.
				_cfg.BusinessLogic.PropertyAddressID_TextChanged(sender, e)

				'Update UI
				_cfg.DataBinder.IsDirty = True
				' The dirty flag is set first because the Save button is shown only for a dirty,
				' valid record.
				_cfg.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End If

		End With

	End Sub

#End Region

#Region "Screen Handlers"

	''' <summary>
	''' Method associated with the OnKeyDown event - Check for shortcut keys.
	''' </summary>
	''' <param name="e"></param>
	Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

		' Each shortcut branch ends with Exit Sub, so one key press triggers at most one action.
		Try

			With _cfg

				'Next Control (F7)
				If (e.KeyCode = Windows.Forms.Keys.F7) Then
					' F7 and F8 both call SelectNextControl on the active control; they differ
					' only in the second argument, False for F7 and True for F8.
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					Exit Sub
				End If

				'Previous Control (F8)
				'--> Note: Active control in PopupContainer doesn't work - not supported.
				If (e.KeyCode = Windows.Forms.Keys.F8) Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					Exit Sub
				End If

				'HighLight Save Button (F12)
				If (e.KeyCode = Windows.Forms.Keys.F12) Then
					' F12 only highlights the Save button; it does not save.
					_cfg.Fields.MainSaveButton.Highlight()
					Exit Sub
				End If

				'Fire Save Button (Alt+S)
				If (e.Alt And e.KeyCode = Windows.Forms.Keys.S) Then
					' Alt+S saves only when the Save button's current permission is Delegated,
					' which Main_RefreshControlPermissions grants only to a dirty, valid record;
					' otherwise the key press does nothing.
					If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Delegated) Then
						' Focus moves to the button before the click handler runs, so the control
						' being edited loses focus first.
						.Fields.MainSaveButton.Select()
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				End If

				'HighLight Cancel Button (F11)
				If (e.KeyCode = Windows.Forms.Keys.F11) Then
					_cfg.Fields.MainCancelButton.Highlight()
					Exit Sub
				End If

				'Fire Cancel Button (Alt+C)
				If (e.Alt And e.KeyCode = Windows.Forms.Keys.C) Then
					' Alt+C is gated the same way as Alt+S, then runs CancelButton_Click, which
					' closes the dialog with a Cancel result.
					If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Delegated) Then
						.Fields.MainCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				End If

			End With

		Catch sde As ScreenDataException
			' A ScreenDataException passes its parameter text and user message to
			' SetAbortAndClose, while other exceptions pass only the exception; most handlers in
			' this class repeat this catch-and-finally pattern.
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			' The Finally block runs on success and failure alike, but ScreenCriticalError is
			' called only when the abort flag is set.
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

#End Region

#Region "Control Handlers"

	''' <summary>
	''' Control property change (Sets visibility and (possibly) enables flags)
	''' </summary>
	Public Sub PropertyAddressID_TextChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				' IsUS is read from the address record for the current PropertyAddressID and falls
				' back to False when no address is chosen.
				.IsUS = If(.PropertyAddressID IsNot Nothing, RENNONOR.DataLayer.Address.Get(.PropertyAddressID).GetSingleValue(Of Boolean)(Silos.Address.Fields.ISUS, True), False)

				' With no address, the full-address box is set to Nothing rather than left showing
				' the previous address.
				.PropertyFullAddressTextBox.Value = If(.PropertyAddressID IsNot Nothing, RENNONOR.DataLayer.Address.Get(.PropertyAddressID).GetSingleValue(Of String)(Silos.Address.Fields.FULLADDRESS, True), Nothing)
				' RefreshState must follow because IsUS decides whether the mortgage origination
				' date is read-only.
				RefreshState()
			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Control property change (Sets visibility and (possibly) enables flags)
	''' </summary>
	Public Sub TaxReturnID_TextChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				' Each tax-return value is looked up by TaxReturnID, and each Boolean falls back
				' to False when no tax return is set.
				.InclSpouse_IsNo = If(.TaxReturnID IsNot Nothing, RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.INCLSPOUSE_ISNO, True), False)

				.IsVersion2OrGreater = If(.TaxReturnID IsNot Nothing, RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.ISVERSION2ORGREATER, True), False)

				' Runs right after IsVersion2OrGreater is loaded, so the settlement label's
				' required marker matches the new value.
				IsVersion2OrGreater_TextChanged(sender, e)

				.TaxReturnStatusID_IsFinal = If(.TaxReturnID IsNot Nothing, RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True), False)

				' VersionNo is a nullable Integer and stays Nothing without a tax return. This
				' handler does not call RefreshState, so the read-only rules that depend on these
				' values apply the next time RefreshState runs.
				.VersionNo = If(.TaxReturnID IsNot Nothing, RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID).GetSingleValue(Of Integer?)(Silos.TaxReturn_Simple.Fields.VERSIONNO, True), Nothing)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Marks the record dirty and recalculates the Save, Cancel and Delete buttons; the changed
	''' value gates no other input, so RefreshState is not needed.
	''' </summary>
	Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub EverRentedYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Empty control when value changes
				If Not .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					' The rental-days value is cleared whether or not a selection remains, so any
					' change to the rented answer empties it.
					.NoOfRentalDaysTextBox.Value = Nothing
				End If

				'Empty control when value changes
				If .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.NoOfRentalDaysTextBox.Value = Nothing
				End If

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)
				' RefreshState reruns because a rented answer that is not Yes makes the
				' rental-days box read-only.
				RefreshState()
			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Only marks the record dirty and recalculates the buttons; the home-exclusion answer gates no
	''' other input.
	''' </summary>
	Public Sub HomeExclusionYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub IsOwned2YearsCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Clear control if value is false
				If .IsOwned2YearsCheckBox.IsChecked = False Then
					' The primary-residence answer is cleared whichever way the box is toggled, so
					' any change empties it.
					.PrimaryResidenceYNAnswerIDComboBox.SelectedValue = Nothing
				End If

				'Clear control if value is true
				If .IsOwned2YearsCheckBox.IsChecked = True Then
					.PrimaryResidenceYNAnswerIDComboBox.SelectedValue = Nothing
				End If

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)
				' RefreshState reruns because an unchecked owned-two-years box makes the
				' primary-residence answer read-only.
				RefreshState()
			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Date, amount and text handlers from here on that do not clear anything only mark the record
	''' dirty and refresh the buttons.
	''' </summary>
	Public Sub MortgageLastNegotiatedDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub MortgageOriginationDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub NoOfRentalDaysTextBox_TextChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub OtherSaleYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Clear control when value changes
				If .OtherSaleYNAnswerIDComboBox.SelectedValue Is Nothing Then
					' The home-exclusion answer is cleared on any change of the other-sale answer,
					' with or without a selection.
					.HomeExclusionYNAnswerIDComboBox.SelectedValue = Nothing
				End If

				'Clear control when value changes
				If .OtherSaleYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
					.HomeExclusionYNAnswerIDComboBox.SelectedValue = Nothing
				End If

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)
				' RefreshState reruns because an other-sale answer that is not Yes makes the
				' home-exclusion answer read-only.
				RefreshState()
			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub PrimaryResidenceYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Clear control when value changes
				If .PrimaryResidenceYNAnswerIDComboBox.SelectedValue Is Nothing Then
					' The other-sale answer is cleared on any change here. The gates form a chain:
					' the owned-two-years box gates primary residence, primary residence gates
					' other sale, and other sale gates home exclusion.
					.OtherSaleYNAnswerIDComboBox.SelectedValue = Nothing
				End If

				'Clear control when value changes
				If .PrimaryResidenceYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
					.OtherSaleYNAnswerIDComboBox.SelectedValue = Nothing
				End If

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)
				' RefreshState reruns because a primary-residence answer that is not Yes makes the
				' other-sale answer read-only.
				RefreshState()
			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub PropertyImprovementYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub PurchaseDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub PurchasePriceTextBox_TextChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub SaleDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub SaleExpenseAmtTextBox_TextChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Empty control when value changes
				If .SaleExpenseAmtTextBox.Value Is Nothing Then
					' The description is cleared on every text change of the amount, so typing "1"
					' then "5" to enter 15 clears it twice.
					.SaleExpenseTextTextBox.Value = Nothing
				End If

				'Empty control when value changes
				If .SaleExpenseAmtTextBox.Value IsNot Nothing Then
					.SaleExpenseTextTextBox.Value = Nothing
				End If

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)
				' RefreshState reruns because an empty amount makes the description read-only.
				RefreshState()
			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub SaleExpenseTextTextBox_TextChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub SalePriceTextBox_TextChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub SettlementAmtTextBox_TextChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub SettlementCurrencyIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub SettlementDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub SettlementYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Empty control when value changes
				If .SettlementYNAnswerIDComboBox.SelectedValue Is Nothing Then
					' Each of the five settlement-dependent inputs is cleared on any change of the
					' settled answer, with or without a selection.
					.MortgageLastNegotiatedDateDatePicker.Value = Nothing
				End If

				'Empty control when value changes
				If .SettlementYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
					.MortgageLastNegotiatedDateDatePicker.Value = Nothing
				End If

				'Empty control when value changes
				If .SettlementYNAnswerIDComboBox.SelectedValue Is Nothing Then
					.MortgageOriginationDateDatePicker.Value = Nothing
				End If

				'Empty control when value changes
				If .SettlementYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
					.MortgageOriginationDateDatePicker.Value = Nothing
				End If

				'Empty control when value changes
				If .SettlementYNAnswerIDComboBox.SelectedValue Is Nothing Then
					.SettlementAmtTextBox.Value = Nothing
				End If

				'Empty control when value changes
				If .SettlementYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
					.SettlementAmtTextBox.Value = Nothing
				End If

				'Empty control when value changes
				If .SettlementYNAnswerIDComboBox.SelectedValue Is Nothing Then
					.SettlementCurrencyIDComboBox.SelectedValue = Nothing
				End If

				'Empty control when value changes
				If .SettlementYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
					.SettlementCurrencyIDComboBox.SelectedValue = Nothing
				End If

				'Empty control when value changes
				If .SettlementYNAnswerIDComboBox.SelectedValue Is Nothing Then
					.SettlementDateDatePicker.Value = Nothing
				End If

				'Empty control when value changes
				If .SettlementYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
					.SettlementDateDatePicker.Value = Nothing
				End If

				'Update Is Yes flag when value in comboBox changes.
				If .SettlementYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
					' Settlement_IsYes comes from the ISYES column of the answer row matching the
					' selected value; it is False when nothing is selected.
					.Settlement_IsYes = RENNONOR.DataLayer.YNAnswer.Get(False, .SettlementYNAnswerIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(Silos.YNAnswer.Fields.ISYES, True)
				Else
					.Settlement_IsYes = False
				End If
				' Called directly so the amount and date labels show or drop the required marker
				' at once.
				Settlement_IsYes_TextChanged(sender, e)

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)
				' RefreshState reruns because an answer that is not Yes makes the last-negotiated
				' date, origination date, settlement amount, currency and date read-only.
				RefreshState()
			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Only marks the record dirty and recalculates the buttons.
	''' </summary>
	Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Update screen state
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.AnyInteraction)

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

#End Region

#Region "Value-Changed Handlers"

	''' <summary>
	''' If this screen is a Tax Return v2 or greater, then display "Mortgage Settled?: *" ;
	''' otherwise, display "Mortgage Settled?:" (meaning Mortgage Settled becomes optional).
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Public Sub IsVersion2OrGreater_TextChanged(sender As System.Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				' The asterisk marks the settled answer as required, matching the Main_IsValid
				' rule that demands it only for version 2 or greater.
				If .IsVersion2OrGreater Then

					.SettlementYNAnswerIDComboBox_Label.Caption = "Mortgage Settled?: *"
				Else

					.SettlementYNAnswerIDComboBox_Label.Caption = "Mortgage Settled?: "
				End If

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' If this screen's Mortgage Settled property = 'Yes', then display "Mortgage Settlement Amt:
	''' *" ; otherwise, display "Mortgage Settlement Amt:".
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Public Sub Settlement_IsYes_TextChanged(sender As System.Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				' The amount and date captions follow Settlement_IsYes, matching the Main_IsValid
				' rules that require both when the answer is Yes.
				If .Settlement_IsYes Then

					.SettlementAmtTextBox_Label.Caption = "Mortgage Settlement Amt: *"
				Else

					.SettlementAmtTextBox_Label.Caption = "Mortgage Settlement Amt: "
				End If

				If .Settlement_IsYes Then

					.SettlementDateDatePicker_Label.Caption = "Mortgage Settlement Date: *"
				Else

					.SettlementDateDatePicker_Label.Caption = "Mortgage Settlement Date: "
				End If

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

#End Region

#Region "Validators"
	''' <summary>
	''' Runs after the purchase date loses focus. A sale-date handler below runs the same
	''' calculation, so a change to either date recalculates the owned-two-years result.
	''' </summary>
	Public Sub PurchaseDateDatePicker_Validated(sender As System.Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Call Custom Method if value has changed
				If .PurchaseDateDatePicker.HasTextChanged Then
					' CalcIsOwned2Years runs only when the text differs from the last saved
					' snapshot, so validating an unchanged date does nothing.
					_cfg.CustomMethodResult = _cfg.CustomMethods.CalcIsOwned2Years(sender, e)

					'Handle result of Custom Method
					If _cfg.CustomMethodResult.IsScreenDataException Then
						' An error result becomes a ScreenDataException caught below, which aborts
						' and closes the screen. The throw skips ResetPrevText, so the snapshot is
						' not updated on that path.
						Throw New ScreenDataException(_cfg.CustomMethodResult)
					ElseIf _cfg.CustomMethodResult.HasMessage Then
						' A result without an error but with a message is only shown to the user;
						' the handler then continues normally.
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If

					'Save the current values to compare in future calls of this handler
					.PurchaseDateDatePicker.ResetPrevText()
				End If
			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub
	Public Sub SaleDateDatePicker_Validated(sender As System.Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				'Call Custom Method if value has changed
				If .SaleDateDatePicker.HasTextChanged Then
					' Same flow as the purchase date: the calculation runs only when the sale date
					' text changed since the last snapshot.
					_cfg.CustomMethodResult = _cfg.CustomMethods.CalcIsOwned2Years(sender, e)

					'Handle result of Custom Method
					If _cfg.CustomMethodResult.IsScreenDataException Then
						Throw New ScreenDataException(_cfg.CustomMethodResult)
					ElseIf _cfg.CustomMethodResult.HasMessage Then
						RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If

					'Save the current values to compare in future calls of this handler
					.SaleDateDatePicker.ResetPrevText()
				End If
			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub
	Public Sub SaleExpenseAmtTextBox_Validated(sender As System.Object, e As System.EventArgs)

		Try

			With _cfg.Fields

				' Only refreshes the snapshot; unlike the date validators, no calculation runs
				' when the amount changes.
				If .SaleExpenseAmtTextBox.HasTextChanged Then

					'Save the current values to compare in future calls of this handler
					.SaleExpenseAmtTextBox.ResetPrevText()
				End If
			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

#End Region

#Region "Control Permissions"


	''' <summary>
	''' Sets the modal permission of the three main buttons from the dirty flag, completeness and
	''' whether the record exists. It has no Try block, so exceptions reach the calling handler's
	''' catch. The gridName argument is not used here.
	''' </summary>
	Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

		Static wasDirty As Boolean

		With _cfg.Fields

			' Example: after one edit on a new record with every required value filled, isDirty
			' and isValid are both True, so Save becomes Delegated and Delete stays Invisible.
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			Dim isValid As Boolean = True

			' Main_IsValid reruns on every refresh, so the Save button follows the current field
			' values rather than an earlier check.
			If Not Main_IsValid() Then
				isValid = False
			End If

			If isDirty <> wasDirty Then
				wasDirty = isDirty
			End If

			' Save is shown only when the record is both changed and complete; an unchanged
			' complete record hides it.
			If isDirty AndAlso isValid Then
				.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Delegated
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
			End If

			' A clean record keeps the button's default caption; a dirty one shows "&Cancel",
			' whose ampersand underlines C in line with the Alt+C shortcut.
			If Not isDirty Then
				.MainCancelButton.ResetCaption()
			Else
				.MainCancelButton.Caption = "&Cancel"
			End If
			' Cancel is always Delegated, so the dialog can always be left.
			.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Delegated

			' Delete is offered only when the record already has an ID, which a new, unsaved
			' record lacks.
			If .TaxCapitalGainPropertyID IsNot Nothing Then
				.MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Delegated
			Else
				.MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
			End If

		End With

	End Sub

#End Region

#Region "Main IsValid"

	''' <summary>
	''' IsValid
	''' </summary>
	Public Function Main_IsValid() As Boolean

		' The chain stops at the first missing required value, and only a record that passes every
		' check reaches isValid = True.
		Dim isValid As Boolean

		With _cfg.Fields

			If .PropertyAddressID Is Nothing Then
				isValid = False
			ElseIf .TaxReturnID Is Nothing Then
				isValid = False
			ElseIf .CurrencyIDComboBox.SelectedValue Is Nothing Then
				isValid = False
			ElseIf .EverRentedYNAnswerIDComboBox.SelectedValue Is Nothing Then
				isValid = False
			ElseIf .PropertyImprovementYNAnswerIDComboBox.SelectedValue Is Nothing Then
				isValid = False
			ElseIf .PurchaseDateDatePicker.Value Is Nothing Then
				isValid = False
			ElseIf .PurchasePriceTextBox.Value Is Nothing Then
				isValid = False
			ElseIf .SaleDateDatePicker.Value Is Nothing Then
				isValid = False
			ElseIf .SalePriceTextBox.Value Is Nothing Then
				isValid = False
			ElseIf (.Settlement_IsYes = True AndAlso .SettlementAmtTextBox.Value Is Nothing) Then
				' These three checks apply only when the settled answer is Yes; then the amount,
				' currency and date must all be filled.
				isValid = False
			ElseIf (.Settlement_IsYes = True AndAlso .SettlementCurrencyIDComboBox.SelectedValue Is Nothing) Then
				isValid = False
			ElseIf (.Settlement_IsYes = True AndAlso .SettlementDateDatePicker.Value Is Nothing) Then
				isValid = False
			ElseIf (.IsVersion2OrGreater = True AndAlso .SettlementYNAnswerIDComboBox.SelectedValue Is Nothing) Then
				' Example: with version 1 and no settled answer, a record that is otherwise
				' complete is valid; with version 2 or greater, the same record is invalid.
				isValid = False
			ElseIf .TSJTypeIDComboBox.SelectedValue Is Nothing Then
				isValid = False
			Else
				isValid = True
			End If

		End With

		' Main_RefreshControlPermissions uses this result to show or hide Save.
		Return isValid

	End Function

#End Region

#Region "State"

	''' <summary>
	''' Gets a new state structure
	''' </summary>
	Protected Function GetState() As State

		With _cfg.Fields

			' The thirteen arguments are positional, so their order must match the State
			' constructor's parameters. Each Yes/No flag is True when nothing is selected or the
			' selected row's ISYES is not True. OrElse ensures SelectedDataRow is read only when a
			' value is selected.
			Return New State(
				.TaxCapitalGainPropertyID Is Nothing _
				, .TaxCapitalGainPropertyID IsNot Nothing _
				, (.EverRentedYNAnswerIDComboBox.SelectedValue Is Nothing) OrElse (Not GeneralHelpers.ExactMatch(.EverRentedYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
				, .SaleExpenseAmtTextBox.Value Is Nothing _
				, GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True) _
				, GeneralHelpers.ExactMatch(.IsOwned2YearsCheckBox.IsChecked, False) _
				, GeneralHelpers.ExactMatch(.IsUS, True) _
				, (.OtherSaleYNAnswerIDComboBox.SelectedValue Is Nothing) OrElse (Not GeneralHelpers.ExactMatch(.OtherSaleYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
				, (.PrimaryResidenceYNAnswerIDComboBox.SelectedValue Is Nothing) OrElse (Not GeneralHelpers.ExactMatch(.PrimaryResidenceYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
				, (.SettlementYNAnswerIDComboBox.SelectedValue Is Nothing) OrElse (Not GeneralHelpers.ExactMatch(.SettlementYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.ISYES), True)) _
				, GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True) _
				, GeneralHelpers.GreaterThanOrEqual(.VersionNo, 4) _
				, GeneralHelpers.ExactMatch(.VersionNo, 1)
				)

		End With

	End Function

	''' <summary>
	''' Refreshes the _currentState variable and also the screen's fields and controls based on this new state
	''' </summary>
	Public Sub RefreshState()

		' Runs in three phases: rebuild the snapshot, reset every listed control's state
		' permission, then assign rules and apply them. The order matters, because applying before
		' the rules would push stale permissions.
		Try

			With _cfg.Fields

				'Get new state
				_currentState = GetState()

				'Reset screen (as required by the ControlPermissions logic)
				.MainSaveButton.ControlPermissions.ResetState()
				' Because everything is reset first, the rules below only ever assign ReadOnly or
				' Invisible; no branch sets a control back to editable.
				.MainDeleteButton.ControlPermissions.ResetState()
				.CurrencyIDComboBox.ControlPermissions.ResetState()
				.EverRentedYNAnswerIDComboBox.ControlPermissions.ResetState()
				.HomeExclusionYNAnswerIDComboBox.ControlPermissions.ResetState()
				.MortgageLastNegotiatedDateDatePicker.ControlPermissions.ResetState()
				.MortgageOriginationDateDatePicker.ControlPermissions.ResetState()
				.NoOfRentalDaysTextBox.ControlPermissions.ResetState()
				.OtherSaleYNAnswerIDComboBox.ControlPermissions.ResetState()
				.PrimaryResidenceYNAnswerIDComboBox.ControlPermissions.ResetState()
				.PropertyImprovementYNAnswerIDComboBox.ControlPermissions.ResetState()
				.PurchaseDateDatePicker.ControlPermissions.ResetState()
				.PurchasePriceTextBox.ControlPermissions.ResetState()
				.SaleDateDatePicker.ControlPermissions.ResetState()
				.SaleExpenseAmtTextBox.ControlPermissions.ResetState()
				.SaleExpenseTextTextBox.ControlPermissions.ResetState()
				.SalePriceTextBox.ControlPermissions.ResetState()
				.SettlementAmtTextBox.ControlPermissions.ResetState()
				.SettlementCurrencyIDComboBox.ControlPermissions.ResetState()
				.SettlementDateDatePicker.ControlPermissions.ResetState()
				.SettlementYNAnswerIDComboBox.ControlPermissions.ResetState()
				.TSJTypeIDComboBox.ControlPermissions.ResetState()
				.Main_EditPropertyAddressButton.ControlPermissions.ResetState()

				'Apply State Logic
				If _currentState.TaxReturnStatusID_IsFinal Then
					' A final tax return makes all twenty input controls reset above read-only, so
					' several controls have more than one rule; any one that holds is enough.
					.CurrencyIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.EverRentedYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.OtherSaleYNAnswerID_IsNotYes Then
					.HomeExclusionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.HomeExclusionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.SettlementYNAnswerID_IsNotYes Then
					.MortgageLastNegotiatedDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.MortgageLastNegotiatedDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				' An address marked US makes the mortgage origination date read-only even when the
				' settled answer is Yes.
				If _currentState.IsUS Then
					.MortgageOriginationDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.SettlementYNAnswerID_IsNotYes Then
					.MortgageOriginationDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.MortgageOriginationDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.EverRentedYNAnswerID_IsNotYes Then
					.NoOfRentalDaysTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.NoOfRentalDaysTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				' From version 4 on, the rental-days box is read-only whatever the rented answer
				' is.
				If _currentState.VersionNo_GreaterThanOrEqualTo4 Then
					.NoOfRentalDaysTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.PrimaryResidenceYNAnswerID_IsNotYes Then
					.OtherSaleYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.OtherSaleYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.IsNotOwned2Years Then
					.PrimaryResidenceYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.PrimaryResidenceYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.PropertyImprovementYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.PurchaseDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.PurchasePriceTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.SaleDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.SaleExpenseAmtTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.HasNoSaleExpenseAmt Then
					.SaleExpenseTextTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.SaleExpenseTextTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.SalePriceTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.SettlementYNAnswerID_IsNotYes Then
					.SettlementAmtTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.SettlementAmtTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.SettlementYNAnswerID_IsNotYes Then
					.SettlementCurrencyIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.SettlementCurrencyIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.SettlementYNAnswerID_IsNotYes Then
					.SettlementDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.SettlementDateDatePicker.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.SettlementYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				' Version 1 makes the settled answer read-only; the same flag locks the TSJ type
				' below, so neither can be edited for such a record.
				If _currentState.VersionNoEquals1 Then
					.SettlementYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				' When the tax return excludes the spouse, the TSJ type combo is read-only.
				If _currentState.InclSpouse_IsNo Then
					.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.VersionNoEquals1 Then
					.TSJTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					' A final return makes Save and Delete read-only here, while
					' Main_RefreshControlPermissions sets their modal permission separately.
					.MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
					.MainDeleteButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
				End If
				If _currentState.TaxReturnStatusID_IsFinal Then
					' The address edit button is hidden, not just made read-only, when the return
					' is final.
					.Main_EditPropertyAddressButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
				End If

				'Apply screen state to controls
				.CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
				' Every control reset above is applied here, so a control added to the rules must
				' also be added to both the reset and apply lists.
				.EverRentedYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.HomeExclusionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.MortgageLastNegotiatedDateDatePicker.ControlPermissions.ApplyPermissionType()
				.MortgageOriginationDateDatePicker.ControlPermissions.ApplyPermissionType()
				.NoOfRentalDaysTextBox.ControlPermissions.ApplyPermissionType()
				.OtherSaleYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.PrimaryResidenceYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.PropertyImprovementYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.PurchaseDateDatePicker.ControlPermissions.ApplyPermissionType()
				.PurchasePriceTextBox.ControlPermissions.ApplyPermissionType()
				.SaleDateDatePicker.ControlPermissions.ApplyPermissionType()
				.SaleExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
				.SaleExpenseTextTextBox.ControlPermissions.ApplyPermissionType()
				.SalePriceTextBox.ControlPermissions.ApplyPermissionType()
				.SettlementAmtTextBox.ControlPermissions.ApplyPermissionType()
				.SettlementCurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
				.SettlementDateDatePicker.ControlPermissions.ApplyPermissionType()
				.SettlementYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				.Main_EditPropertyAddressButton.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.MainDeleteButton.ControlPermissions.ApplyPermissionType()

			End With

		Catch sde As ScreenDataException
			_cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)

		Finally
			If (_cfg.IsAbortAndClose) Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

#End Region

#Region "Commands"

	''' <summary>
	''' Saves the screen's data, then closes, reloads or resets the screen.
	''' </summary>
	Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

		Dim isSaveSuccessful As Boolean = True

		With _cfg.Fields

			' The permission check is repeated here, so Alt+S and a button click pass through the
			' same gate.
			If (.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Delegated) Then

				'Run custom Pre-Save method
				If Not (_cfg.DataBinder.Main_PreSave()) Then
					' A False result from the pre-save step ends the click with nothing saved and
					' the dialog left open.
					Exit Sub
				End If

				'Save (via the DataBinder)
				Dim savedOk As Boolean = _cfg.DataBinder.Main_Save()

				'Handle Dialog/Screen close
				If (savedOk) And (isSaveSuccessful) Then
					' Example: with close-on-save set, a successful save sets DialogResult to OK,
					' which ends the dialog and returns that result to the code that opened it.
					If (_cfg.IsCloseOnSave) Then

						'Close Screen
						_cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
					ElseIf (Not _cfg.IsResetOnSave) Then

						'Reload screen in Editor mode
						_cfg.IsInitialised = False
						' The current record ID is copied into the spawn parameters so the reload
						' opens this record in edit mode.
						_cfg.SpawnParameters.TaxCapitalGainPropertyID = .TaxCapitalGainPropertyID
						_cfg.Refresh()
					End If
				End If

				'Handle Screen reset (ResetOnSave property was set in BOL by user)
				If (savedOk) And (isSaveSuccessful) AndAlso (_cfg.IsResetOnSave) Then
					' With reset-on-save set, the screen is reloaded without copying the ID. If
					' close-on-save is also set, both the OK result and this reload happen.
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If

			End If

		End With

	End Sub

	Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)

		With _cfg.Fields

			' Closes at once with a Cancel result; no check of unsaved changes is made here.
			_cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
			_cfg.DialogForm.Close()

		End With

	End Sub

	Public Sub DeleteButton_Click(sender As Object, e As System.EventArgs)

		Dim response As Windows.Forms.DialogResult

		With _cfg.Fields

			'Fire Data Layer Method
			response = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?")
			If (response = Windows.Forms.DialogResult.Yes) Then
				' The dialog closes with OK only when the user confirms and the delete succeeds; a
				' No answer or a failed delete leaves the screen open.
				If (_cfg.DataBinder.Delete()) Then

					'Close Window (Always Close No matter what the property is to Save()
					_cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
				End If
			End If

		End With

	End Sub

#End Region

End Class

End Namespace
