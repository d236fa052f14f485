' Runs the logic behind a tax property editor dialog, reading and writing every screen value
' through the Configuration given to the constructor. Each input handler marks the DataBinder
' dirty and then calls Main_RefreshControlPermissions, which asks Main_IsValid whether Save may be
' shown. Handlers for answers that gate other inputs also clear those inputs, recompute derived
' flags and call RefreshState. RefreshState builds a State snapshot with GetState, resets each
' control's permissions, assigns read-only or hidden states from the snapshot and then applies
' them. Handler exceptions go to SetAbortAndClose and, when the abort flag is set, are reported
' through MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports Security = RalnoRo.WinForms.Security
Imports Silos = TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.TaxProperty

Namespace TaxProperty.Editor
''' <summary>
''' Keeps no screen data of its own: every read and write goes through the Configuration reference,
''' and the only local state is the last State snapshot built by RefreshState.
''' </summary>
Public Class BusinessLogic


#Region "Constructor"

	''' <summary>
	''' Only stores the reference; nothing on the configuration is read here, so Fields, DataBinder
	''' and DialogForm need to be ready only once the first handler runs.
	''' </summary>
	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

#End Region


#Region "Accessors"

	''' <summary>
	''' The single link to the screen's fields, data binder, dialog form and custom methods;
	''' ReadOnly, so it cannot be swapped after construction.
	''' </summary>
	Private ReadOnly _cfg As Configuration

#End Region


#Region "State"

	''' <summary>
	''' Nothing until RefreshState first runs, after which each RefreshState call replaces it with a
	''' new snapshot from GetState.
	''' </summary>
	Private _currentState As State

	''' <summary>
	''' Can lag behind the fields: the handlers that only mark the screen dirty do not call
	''' RefreshState, so this keeps the snapshot from the last RefreshState call.
	''' </summary>
	Friend ReadOnly Property CurrentState() As State
		Get
			Return _currentState
		End Get
	End Property

#End Region


#Region "Generated Code"
	''' <summary>
	''' Opens the address editor as a modal dialog on the current address, and on any result other
	''' than Cancel copies the chosen address id back, reloads the values derived from it, marks the
	''' screen dirty, re-evaluates the buttons and finally runs the custom post-navigation hook.
	''' </summary>
	Public Sub MAIN_EDITADDRESSBUTTON_Click(sender As Object, e As System.EventArgs)
		With _cfg.Fields
			' AddressID carries the current PropertyAddressID, which has no value when no address
			' has been chosen yet.
			Dim sp As New Screens.Address.Editor.SpawnParameters With {.AddressID = _cfg.Fields.PropertyAddressID}
			Dim result As ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.Address.Editor.Configuration), sp)
			Dim f As Screens.Address.Editor.Fields = result.Fields

			' Any result other than Cancel, including OK, counts as accepting the edited address.
			If result.Result <> DialogResult.Cancel Then
				.PropertyAddressID = f.AddressID
				' Re-running the address-changed handler reloads the UK flag and full address text
				' and calls RefreshState. This happens before IsDirty is set and the buttons are
				' re-evaluated, so validation already sees the new address.
				_cfg.BusinessLogic.PropertyAddressID_TextChanged(sender, e)
				_cfg.DataBinder.IsDirty = True
				' Nothing here gives the enum parameter its default value, and gridName stays
				' Nothing.
				_cfg.BusinessLogic.Main_RefreshControlPermissions(Nothing)
			End If

			' Uses the same condition as the block above, so the custom hook only runs after an
			' accepted dialog and sees the updated PropertyAddressID.
			If Not result.Result = DialogResult.Cancel Then
				Try
					' The hook's result is stored on the configuration; a user message is shown
					' only when it reports one.
					_cfg.CustomMethodResult = _cfg.CustomMethods.MAIN_EDITADDRESSBUTTON_PostNav(sender, e, result.Fields)
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				Catch ex As Exception
					' A failing custom hook is only logged: unlike the other handlers it does not
					' set the abort flag, so the screen stays open.
					MainForm.LogCustomMethodException(ex)
					Exit Sub
				End Try

			End If
		End With
	End Sub
#End Region

#Region "Shortcuts"
	''' <summary>
	''' Maps keys to actions, testing them in order so that the first match wins. F7 and F8 move
	''' focus, F12 and F11 only highlight Save and Cancel, and Alt+S and Alt+C run those buttons'
	''' click handlers.
	''' </summary>
	Public Sub KeyDown(ByVal e As KeyEventArgs)
		Try
			With _cfg
				If e.KeyCode = Keys.F7 Then
					' F7 passes False and F8 passes True as the second argument, so the two keys
					' move focus in opposite directions from the active control.
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
				ElseIf e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
				ElseIf e.KeyCode = Keys.F12 Then
					_cfg.Fields.MainSaveButton.Highlight()
				ElseIf e.Alt And e.KeyCode = Keys.S Then
					' The shortcut fires only while Save's current permission is Enabled, so a
					' hidden or read-only Save (for example on a final tax return) cannot be
					' triggered from the keyboard.
					If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
						_cfg.Fields.MainSaveButton.Select()
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
				ElseIf e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
				ElseIf e.Alt And e.KeyCode = Keys.C Then
					If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
						_cfg.Fields.MainCancelButton.Select()
						' Goes straight to the cancel handler, which closes the dialog without
						' checking for unsaved changes.
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If
			End With
		Catch ex As ScreenDataException
			' A ScreenDataException passes its message, parameter text and user-facing message on,
			' so the abort can report more than the bare exception.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			' Any other exception is handed over on its own.
			_cfg.SetAbortAndClose(ex)
		Finally
			' Checks the configuration's abort flag rather than whether this call threw, so the
			' critical-error report also fires when the flag was already set before the handler
			' ran. Every other handler here that uses the same Finally block behaves the same way.
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region

#Region "PropertyAddressID_TextChanged"
	''' <summary>
	''' Derives CountryID_IsUK and the full address text from the address record. Each value comes
	''' from its own Address.Get call, so one change fetches the record twice. With no address both
	''' are cleared: the flag becomes False and the text Nothing.
	''' </summary>
	Public Sub PropertyAddressID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				' The UK flag falls back to False rather than Nothing when there is no address.
				If .PropertyAddressID.HasValue Then
					.CountryID_IsUK = RENNONOR.DataLayer.Address.Get(.PropertyAddressID, Nothing).GetSingleValue(Of Boolean)(Silos.Address.Fields.IsUK, True)
				Else
					.CountryID_IsUK = False
				End If
				' The second lookup repeats the HasValue test, so the address text is empty
				' exactly when the flag was forced to False.
				If .PropertyAddressID.HasValue Then
					.PropertyFullAddressTextBox.Value = RENNONOR.DataLayer.Address.Get(.PropertyAddressID, Nothing).GetSingleValue(Of String)(Silos.Address.Fields.FULLADDRESS, True)
				Else
					.PropertyFullAddressTextBox.Value = Nothing
				End If
				
				' RefreshState is required here because GetState reads PropertyAddressID; for
				' example, clearing the address makes LandValueTextBox read-only.
				RefreshState()
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "TaxReturnID_TextChanged"
	''' <summary>
	''' Loads four values from the tax return record, each with its own TaxReturn_Simple.Get call,
	''' and falls back to False or Nothing when no tax return is set. It does not call RefreshState,
	''' so the read-only rules that depend on these values change only at the next RefreshState
	''' call.
	''' </summary>
	Public Sub TaxReturnID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				' InclSpouse_IsNo later feeds the State flag that makes the TSJ type combo
				' read-only.
				If .TaxReturnID.HasValue Then
					.InclSpouse_IsNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.InclSpouse_IsNo, True)
				Else
					.InclSpouse_IsNo = False
				End If
				If .TaxReturnID.HasValue Then
					.IsVersion1 = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.IsVersion1, True)
				Else
					.IsVersion1 = False
				End If
				' Runs right after IsVersion1 is assigned so the Ever Rented caption matches the
				' rule Main_IsValid applies to the same flag.
				IsVersion1_TextChanged(sender, e)
				If .TaxReturnID.HasValue Then
					.TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(Silos.TaxReturn_Simple.Fields.TaxReturnStatusID_IsFinal, True)
				Else
					.TaxReturnStatusID_IsFinal = False
				End If
				If .TaxReturnID.HasValue Then
					' VersionNo is a nullable Integer; GetState compares it with 1 both for the
					' version flags and for the Ever Rented part of the snapshot.
					.VersionNo = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Integer?)(Silos.TaxReturn_Simple.Fields.VersionNo, True)
				Else
					.VersionNo = Nothing
				End If
				
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "ConvertToRentDateDatePicker_ValueChanged"
	''' <summary>
	''' Marks the screen dirty and re-evaluates Save, Cancel and Delete. No RefreshState call is
	''' needed because GetState does not read this control. When HasBeenRented is true and the date
	''' is cleared, Main_IsValid returns False and Save becomes Hidden.
	''' </summary>
	Public Sub ConvertToRentDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				' IsDirty must be set before Main_RefreshControlPermissions runs, since that
				' method reads it to decide whether Save can be enabled.
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region

#Region "CurrencyIDComboBox_SelectedValueChanged"
	''' <summary>
	''' Same dirty-and-revalidate pattern; a currency is always required by Main_IsValid, so
	''' clearing it hides Save.
	''' </summary>
	Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region

#Region "CurrentValueTextBox_TextChanged"
	''' <summary>
	''' Same pattern; this value is required only while HasBeenRentedAndNoProformaData is true.
	''' </summary>
	Public Sub CurrentValueTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "EverRentedYNAnswerIDComboBox_SelectedValueChanged"
	''' <summary>
	''' Clears the nine inputs that RefreshState makes read-only while the answer is not Yes. It
	''' then recomputes HasBeenRented and HasBeenRentedAndNoProformaData and refreshes their
	''' captions, marks the screen dirty, re-evaluates the buttons and rebuilds the State. The flags
	''' are assigned before validation runs so the new required fields are already in force.
	''' </summary>
	Public Sub EverRentedYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				' Each pair of If blocks covers both outcomes of HasValue, so every field listed
				' is cleared on any change of this combo, including a switch from one answer to
				' another.
				If Not .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.ConvertToRentDateDatePicker.Value = Nothing
				End If
				If .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.ConvertToRentDateDatePicker.Value = Nothing
				End If
				If Not .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.CurrentValueTextBox.Value = Nothing
				End If
				If .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.CurrentValueTextBox.Value = Nothing
				End If
				If Not .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.LandValueTextBox.Value = Nothing
				End If
				If .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.LandValueTextBox.Value = Nothing
				End If
				If Not .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.OtherIncomeAmtTextBox.Value = Nothing
				End If
				If .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.OtherIncomeAmtTextBox.Value = Nothing
				End If
				If Not .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.PropertyExpenseYNAnswerIDComboBox.SelectedValue = Nothing
				End If
				If .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.PropertyExpenseYNAnswerIDComboBox.SelectedValue = Nothing
				End If
				If Not .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.PurchaseDateDatePicker.Value = Nothing
				End If
				If .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.PurchaseDateDatePicker.Value = Nothing
				End If
				If Not .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.PurchasePriceTextBox.Value = Nothing
				End If
				If .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.PurchasePriceTextBox.Value = Nothing
				End If
				If Not .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.RentAmtTextBox.Value = Nothing
				End If
				If .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.RentAmtTextBox.Value = Nothing
				End If
				If Not .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.RentDaysTextBox.Value = Nothing
				End If
				If .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.RentDaysTextBox.Value = Nothing
				End If
				' HasBeenRented comes from the IsYes column of the selected answer's YNAnswer
				' record. Picking a Yes answer makes ConvertToRentDate and RentDays required and
				' adds " *" to their captions.
				If .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					.HasBeenRented = RENNONOR.DataLayer.YNAnswer.Get(False, .EverRentedYNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Silos.YNAnswer.Fields.IsYes, True)
				Else
					' With no answer selected, nothing that depends on renting is required.
					.HasBeenRented = False
				End If
				' The caption refresh must follow the flag assignment, since it reads
				' HasBeenRented.
				HasBeenRented_TextChanged(sender, e)
				If .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then
					' This flag is set from the same IsYes value as HasBeenRented, and is false
					' when proforma data exists.
					.HasBeenRentedAndNoProformaData = RENNONOR.DataLayer.YNAnswer.Get(False, .EverRentedYNAnswerIDComboBox.SelectedValue, False, Nothing).GetSingleValue(Of Boolean)(Silos.YNAnswer.Fields.IsYes, True) AndAlso Not GeneralHelpers.ExactMatch(.HasProformaData, True)
				Else
					.HasBeenRentedAndNoProformaData = False
				End If
				HasBeenRentedAndNoProformaData_TextChanged(sender, e)
				' Dirty is set after the dependent fields are cleared, so the cleared values count
				' as unsaved changes.
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
				' RefreshState runs last so the rebuilt State reads the new Ever Rented answer and
				' applies the read-only rules to the fields just cleared.
				RefreshState()
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region

#Region "LandValueTextBox_TextChanged"
	''' <summary>
	''' Same dirty-and-revalidate pattern; Main_IsValid does not check this value, so only the dirty
	''' flag changes the outcome.
	''' </summary>
	Public Sub LandValueTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "OtherIncomeAmtTextBox_TextChanged"
	''' <summary>
	''' Same pattern; this amount is not checked by Main_IsValid.
	''' </summary>
	Public Sub OtherIncomeAmtTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "OtherRelationshipTextTextBox_TextChanged"
	''' <summary>
	''' Same pattern; this free text is not checked by Main_IsValid.
	''' </summary>
	Public Sub OtherRelationshipTextTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "OwnershipPercentTextBox_TextChanged"
	''' <summary>
	''' Same pattern; this percentage is not checked by Main_IsValid.
	''' </summary>
	Public Sub OwnershipPercentTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "PropertyExpenseDocYNAnswerIDComboBox_SelectedValueChanged"
	''' <summary>
	''' Clears exactly the three inputs that RefreshState makes read-only while this answer is not
	''' No: other income, the expense answer and the rent amount. It then marks the screen dirty,
	''' re-evaluates the buttons and rebuilds the State.
	''' </summary>
	Public Sub PropertyExpenseDocYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				' As with the Ever Rented combo, the paired Ifs clear each field whether or not an
				' answer is now selected.
				If Not .PropertyExpenseDocYNAnswerIDComboBox.SelectedValue.HasValue Then
					.OtherIncomeAmtTextBox.Value = Nothing
				End If
				If .PropertyExpenseDocYNAnswerIDComboBox.SelectedValue.HasValue Then
					.OtherIncomeAmtTextBox.Value = Nothing
				End If
				If Not .PropertyExpenseDocYNAnswerIDComboBox.SelectedValue.HasValue Then
					.PropertyExpenseYNAnswerIDComboBox.SelectedValue = Nothing
				End If
				If .PropertyExpenseDocYNAnswerIDComboBox.SelectedValue.HasValue Then
					.PropertyExpenseYNAnswerIDComboBox.SelectedValue = Nothing
				End If
				If Not .PropertyExpenseDocYNAnswerIDComboBox.SelectedValue.HasValue Then
					.RentAmtTextBox.Value = Nothing
				End If
				If .PropertyExpenseDocYNAnswerIDComboBox.SelectedValue.HasValue Then
					.RentAmtTextBox.Value = Nothing
				End If
				' Dirty comes after the clearing so the emptied fields are treated as edits.
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
				' Needed because GetState reads this combo's IsNo column to build the
				' expense-document flag.
				RefreshState()
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "PropertyExpenseYNAnswerIDComboBox_SelectedValueChanged"
	''' <summary>
	''' Same dirty-and-revalidate pattern; this answer is not checked by Main_IsValid.
	''' </summary>
	Public Sub PropertyExpenseYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "PropertyImprovementYNAnswerIDComboBox_SelectedValueChanged"
	''' <summary>
	''' Same pattern; this answer is always required by Main_IsValid.
	''' </summary>
	Public Sub PropertyImprovementYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region

#Region "PurchaseDateDatePicker_ValueChanged"
	''' <summary>
	''' Same pattern; the purchase date is not checked by Main_IsValid.
	''' </summary>
	Public Sub PurchaseDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region

#Region "PurchasePriceTextBox_TextChanged"
	''' <summary>
	''' Same pattern; the purchase price is required only while HasBeenRentedAndNoProformaData is
	''' true.
	''' </summary>
	Public Sub PurchasePriceTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "RentAmtTextBox_TextChanged"
	''' <summary>
	''' Same pattern; the rent amount is not checked by Main_IsValid.
	''' </summary>
	Public Sub RentAmtTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "RentDaysTextBox_TextChanged"
	''' <summary>
	''' Same pattern; rented days are required only while HasBeenRented is true.
	''' </summary>
	Public Sub RentDaysTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "ResidentDaysTextBox_TextChanged"
	''' <summary>
	''' Same pattern; resident days are always required by Main_IsValid.
	''' </summary>
	Public Sub ResidentDaysTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region


#Region "SharedOwnershipYNAnswerIDComboBox_SelectedValueChanged"
	''' <summary>
	''' Clears the ownership percentage and the tax relationship, the two inputs made read-only
	''' while shared ownership is not Yes. It then marks the screen dirty, re-evaluates the buttons
	''' and rebuilds the State.
	''' </summary>
	Public Sub SharedOwnershipYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				' The paired Ifs clear each field on any change of the combo, whatever the new
				' selection.
				If Not .SharedOwnershipYNAnswerIDComboBox.SelectedValue.HasValue Then
					.OwnershipPercentTextBox.Value = Nothing
				End If
				If .SharedOwnershipYNAnswerIDComboBox.SelectedValue.HasValue Then
					.OwnershipPercentTextBox.Value = Nothing
				End If
				If Not .SharedOwnershipYNAnswerIDComboBox.SelectedValue.HasValue Then
					.TaxRelationshipIDComboBox.SelectedValue = Nothing
				End If
				If .SharedOwnershipYNAnswerIDComboBox.SelectedValue.HasValue Then
					.TaxRelationshipIDComboBox.SelectedValue = Nothing
				End If
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
				' Needed because GetState reads this combo's IsYes column.
				RefreshState()
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "TaxRelationshipIDComboBox_SelectedValueChanged"
	''' <summary>
	''' Clears the other-relationship text on any change, since that box is read-only unless the
	''' selected relationship is flagged IsOther. It then marks the screen dirty, re-evaluates the
	''' buttons and rebuilds the State.
	''' </summary>
	Public Sub TaxRelationshipIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				If Not .TaxRelationshipIDComboBox.SelectedValue.HasValue Then
					.OtherRelationshipTextTextBox.Value = Nothing
				End If
				If .TaxRelationshipIDComboBox.SelectedValue.HasValue Then
					.OtherRelationshipTextTextBox.Value = Nothing
				End If
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
				' Needed because GetState reads the selected relationship's IsOther column.
				RefreshState()
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region

#Region "TSJTypeIDComboBox_SelectedValueChanged"
	''' <summary>
	''' Same dirty-and-revalidate pattern; this combo is always required by Main_IsValid.
	''' </summary>
	Public Sub TSJTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(Nothing)
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region


#Region "HasBeenRented_TextChanged"
	''' <summary>
	''' Marks the rent-date and rented-days captions with " *" while HasBeenRented is true, matching
	''' the two Main_IsValid rules that require those fields under the same flag.
	''' </summary>
	Public Sub HasBeenRented_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				' HasBeenRented is nullable; an If over a Boolean that is Nothing takes the Else
				' branch, so an unknown flag shows the unmarked caption.
				If .HasBeenRented Then
					.ConvertToRentDateDatePicker_Label.Caption = "Convert To Rent Date: *"
				Else
					.ConvertToRentDateDatePicker_Label.Caption = "Convert To Rent Date: "
				End If
				If .HasBeenRented Then
					.RentDaysTextBox_Label.Caption = "Rented Days: *"
				Else
					.RentDaysTextBox_Label.Caption = "Rented Days: "
				End If
				
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "HasBeenRentedAndNoProformaData_TextChanged"
	''' <summary>
	''' Marks the value-at-conversion and purchase-price captions with " *" while
	''' HasBeenRentedAndNoProformaData is true, matching the Main_IsValid rules for those two
	''' fields.
	''' </summary>
	Public Sub HasBeenRentedAndNoProformaData_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				' A flag that is Nothing shows the unmarked caption, just as Main_IsValid treats
				' it as False.
				If .HasBeenRentedAndNoProformaData Then
					.CurrentValueTextBox_Label.Caption = "FMV Value At Conversion: *"
				Else
					.CurrentValueTextBox_Label.Caption = "FMV Value At Conversion: "
				End If
				If .HasBeenRentedAndNoProformaData Then
					.PurchasePriceTextBox_Label.Caption = "Purchase Price: *"
				Else
					.PurchasePriceTextBox_Label.Caption = "Purchase Price: "
				End If
				
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "IsVersion1_TextChanged"
	''' <summary>
	''' Marks the Ever Rented caption with " *" while IsVersion1 is true, the same condition under
	''' which Main_IsValid requires an answer.
	''' </summary>
	Public Sub IsVersion1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				If .IsVersion1 Then
					.EverRentedYNAnswerIDComboBox_Label.Caption = "Ever Rented?: *"
				Else
					.EverRentedYNAnswerIDComboBox_Label.Caption = "Ever Rented?: "
				End If
				
			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region

#Region "Validation"
	''' <summary>
	''' Sets the modal permissions of the three main buttons. Save is Enabled only when the screen
	''' is dirty and Main_IsValid passes, otherwise Hidden. Cancel is always Enabled and shows
	''' "&amp;Cancel" only while dirty. Delete is Enabled only once a TaxPropertyID exists. Neither
	''' parameter is read in the body.
	''' </summary>
	Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
		Static _modeIsDirty As Boolean
		With _cfg.Fields
			' Read fresh on every call, which is why each handler sets IsDirty before calling
			' here.
			Dim modeIsDirty As Boolean = _cfg.DataBinder.IsDirty

			Dim modelIsValid As Boolean = True
			' Validation runs on every call, including the many calls made by simple text-changed
			' handlers.
			If Not Main_IsValid() Then modelIsValid = False
			'Save Button
			If modeIsDirty <> _modeIsDirty Then _modeIsDirty = modeIsDirty

			'Do validation
			If modeIsDirty AndAlso modelIsValid <> False Then
				' For a new record with every required field filled and at least one edit, Save is
				' Enabled while Delete stays Hidden.
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
			End If

			' When nothing has been edited, ResetCaption restores Cancel's default caption.
			If modeIsDirty Then
				.MainCancelButton.Caption = "&Cancel"
			Else
				.MainCancelButton.ResetCaption()
			End If
			.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled

			'Delete Button
			If .TaxPropertyID.HasValue Then
				' A TaxPropertyID exists only for a stored record, so a new, unsaved screen never
				' offers Delete.
				.MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
			Else
				.MainDeleteButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
			End If

		End With
	End Sub

	''' <summary>
	''' Returns False at the first rule that fails and True only when none fails, so the order of
	''' the checks does not change the result. Combos and the date picker are tested with HasValue
	''' and text boxes with Is Nothing. Conditional rules use GetValueOrDefault(False), so a derived
	''' flag that is Nothing never makes a field required.
	''' </summary>
	Public Function Main_IsValid() As Boolean
		With _cfg.Fields
			' An address and a tax return are required for every record.
			If Not .PropertyAddressID.HasValue Then Return False
			If Not .TaxReturnID.HasValue Then Return False
			' With HasBeenRented = True and no conversion date the record is invalid and Save
			' stays Hidden; with the flag False or Nothing the date is optional.
			If .HasBeenRented.GetValueOrDefault(False) AndAlso Not .ConvertToRentDateDatePicker.Value.HasValue Then Return False
			If Not .CurrencyIDComboBox.SelectedValue.HasValue Then Return False
			' Both this rule and the purchase-price rule further down depend on
			' HasBeenRentedAndNoProformaData, which the Ever Rented handler sets to False whenever
			' proforma data exists.
			If .HasBeenRentedAndNoProformaData.GetValueOrDefault(False) AndAlso .CurrentValueTextBox.Value Is Nothing Then Return False
			If .IsVersion1.GetValueOrDefault(False) AndAlso Not .EverRentedYNAnswerIDComboBox.SelectedValue.HasValue Then Return False
			If Not .PropertyExpenseDocYNAnswerIDComboBox.SelectedValue.HasValue Then Return False
			If Not .PropertyImprovementYNAnswerIDComboBox.SelectedValue.HasValue Then Return False
			If .HasBeenRentedAndNoProformaData.GetValueOrDefault(False) AndAlso .PurchasePriceTextBox.Value Is Nothing Then Return False
			If .HasBeenRented.GetValueOrDefault(False) AndAlso .RentDaysTextBox.Value Is Nothing Then Return False
			' Resident days, the shared-ownership answer and the TSJ type are required
			' unconditionally.
			If .ResidentDaysTextBox.Value Is Nothing Then Return False
			If Not .SharedOwnershipYNAnswerIDComboBox.SelectedValue.HasValue Then Return False
			If Not .TSJTypeIDComboBox.SelectedValue.HasValue Then Return False
		End With
		Return True
	End Function
#End Region

#Region "State Management"
	''' <summary>
	''' Builds a State from positional arguments, so their order must match the State constructor's
	''' parameter order exactly. Answer-based flags read the IsYes, IsNo or IsOther column from the
	''' combo's SelectedDataRow, and AndAlso keeps the row from being read when nothing is selected.
	''' Because each is written as Not (selected AndAlso answer), an empty combo counts as "not
	''' Yes", "not No" or "not Other"; for example an empty shared-ownership answer makes the
	''' percentage read-only.
	''' </summary>
	Protected Function GetState() As State
		With _cfg.Fields
			' The third argument also requires GeneralHelpers.ExactMatch(VersionNo, 1), so the
			' Ever Rented part of the snapshot depends on the tax return's version as well as on
			' the answer.
			Return New State _
				(
					Not .TaxPropertyID.HasValue,
					.TaxPropertyID.HasValue,
					Not (.EverRentedYNAnswerIDComboBox.SelectedValue.HasValue AndAlso .EverRentedYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.IsYes) = True) AndAlso GeneralHelpers.ExactMatch(.VersionNo, 1),
					Not .PropertyAddressID.HasValue,
					GeneralHelpers.ExactMatch(.HasProformaData, True),
					GeneralHelpers.ExactMatch(.HasProformaData, True) AndAlso (.PrevConvertToRentDate.HasValue),
					GeneralHelpers.ExactMatch(.InclSpouse_IsNo, True),
					Not (.PropertyExpenseDocYNAnswerIDComboBox.SelectedValue.HasValue AndAlso .PropertyExpenseDocYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.IsNo) = True),
					Not (.SharedOwnershipYNAnswerIDComboBox.SelectedValue.HasValue AndAlso .SharedOwnershipYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.YNAnswer.Fields.IsYes) = True),
					Not (.TaxRelationshipIDComboBox.SelectedValue.HasValue AndAlso .TaxRelationshipIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.TaxRelationship.Fields.IsOther) = True),
					GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
					GeneralHelpers.GreaterThan(.VersionNo, 1),
					GeneralHelpers.ExactMatch(.VersionNo, 1)
				)
		End With
	End Function

	'Revert to the base state. Then apply the state changes
	'which make sense for this form.
	Public Sub RefreshState()
		' The steps must run in this order: take the snapshot, reset each control, assign state
		' permissions from the snapshot, then apply them. Applying before the assignments would
		' show the previous state.
		Try
			With _cfg.Fields
				' Assigned before any control is touched; if GetState throws, the previous
				' snapshot is kept and the abort path runs.
				_currentState = GetState()

				'Reset States
				.MainSaveButton.ControlPermissions.ResetState()
				' The rules below only ever assign ReadOnly or Hidden and never restore a control,
				' so returning a control to normal when a condition becomes false has to happen in
				' this reset pass.
				.MainDeleteButton.ControlPermissions.ResetState()
				.ConvertToRentDateDatePicker.ControlPermissions.ResetState()
				.CurrencyIDComboBox.ControlPermissions.ResetState()
				.CurrentValueTextBox.ControlPermissions.ResetState()
				.EverRentedYNAnswerIDComboBox.ControlPermissions.ResetState()
				.LandValueTextBox.ControlPermissions.ResetState()
				.OtherIncomeAmtTextBox.ControlPermissions.ResetState()
				.OtherRelationshipTextTextBox.ControlPermissions.ResetState()
				.OwnershipPercentTextBox.ControlPermissions.ResetState()
				.PropertyExpenseDocYNAnswerIDComboBox.ControlPermissions.ResetState()
				.PropertyExpenseYNAnswerIDComboBox.ControlPermissions.ResetState()
				.PropertyImprovementYNAnswerIDComboBox.ControlPermissions.ResetState()
				.PurchaseDateDatePicker.ControlPermissions.ResetState()
				.PurchasePriceTextBox.ControlPermissions.ResetState()
				.RentAmtTextBox.ControlPermissions.ResetState()
				.RentDaysTextBox.ControlPermissions.ResetState()
				.ResidentDaysTextBox.ControlPermissions.ResetState()
				.SharedOwnershipYNAnswerIDComboBox.ControlPermissions.ResetState()
				.TaxRelationshipIDComboBox.ControlPermissions.ResetState()
				.TSJTypeIDComboBox.ControlPermissions.ResetState()
				.Main_EditAddressButton.ControlPermissions.ResetState()
				'---------------------------------------------------------
				'Apply State permission changes
				'---------------------------------------------------------
				If _currentState.EverRentedYNAnswerID_IsNotYes Then .ConvertToRentDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				' Several rules can target the same control, but each rule for a given control
				' assigns the same value, so any one true condition is enough and the order of the
				' rules does not matter.
				If _currentState.HasProformaDataAndHasPrevConvertToRentDate Then .ConvertToRentDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				' A final tax return makes every control in the reset list read-only, and the
				' address button hidden, whatever the other flags are.
				If _currentState.TaxReturnStatusID_IsFinal Then .ConvertToRentDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .CurrencyIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.EverRentedYNAnswerID_IsNotYes Then .CurrentValueTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.HasProformaData Then .CurrentValueTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .CurrentValueTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .EverRentedYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				' The Ever Rented answer locks only for a final return or a VersionNo greater than
				' 1.
				If _currentState.VersionNo_GreaterThan1 Then .EverRentedYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.EverRentedYNAnswerID_IsNotYes Then .LandValueTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.HasNoPropertyAddressID Then .LandValueTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.HasProformaData Then .LandValueTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .LandValueTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.EverRentedYNAnswerID_IsNotYes Then .OtherIncomeAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.PropertyExpenseDocYNAnswerID_IsNotNo Then .OtherIncomeAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .OtherIncomeAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxRelationshipID_IsNotOther Then .OtherRelationshipTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .OtherRelationshipTextTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.SharedOwnershipYNAnswerID_IsNotYes Then .OwnershipPercentTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .OwnershipPercentTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .PropertyExpenseDocYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				' The expense-document answer locks on a version-1 tax return as well as a final
				' one.
				If _currentState.VersionNoEquals1 Then .PropertyExpenseDocYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.EverRentedYNAnswerID_IsNotYes Then .PropertyExpenseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.PropertyExpenseDocYNAnswerID_IsNotNo Then .PropertyExpenseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .PropertyExpenseYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .PropertyImprovementYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.EverRentedYNAnswerID_IsNotYes Then .PurchaseDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.HasProformaData Then .PurchaseDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .PurchaseDateDatePicker.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.EverRentedYNAnswerID_IsNotYes Then .PurchasePriceTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.HasProformaData Then .PurchasePriceTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .PurchasePriceTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.EverRentedYNAnswerID_IsNotYes Then .RentAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.PropertyExpenseDocYNAnswerID_IsNotNo Then .RentAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .RentAmtTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.EverRentedYNAnswerID_IsNotYes Then .RentDaysTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .RentDaysTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .ResidentDaysTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .SharedOwnershipYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.SharedOwnershipYNAnswerID_IsNotYes Then .TaxRelationshipIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .TaxRelationshipIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				' The TSJ type has the most triggers: proforma data, InclSpouse_IsNo, a final
				' return or version 1.
				If _currentState.HasProformaData Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.InclSpouse_IsNo Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.VersionNoEquals1 Then .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				If _currentState.TaxReturnStatusID_IsFinal Then .MainDeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
				' The address button is hidden rather than made read-only, under either proforma
				' data or a final return.
				If _currentState.HasProformaData Then .Main_EditAddressButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden
				If _currentState.TaxReturnStatusID_IsFinal Then .Main_EditAddressButton.ControlPermissions.StatePermissionType = Security.PermissionType.Hidden

				'Apply State and other permission changes
				.ConvertToRentDateDatePicker.ControlPermissions.ApplyPermissionType()
				' Applies to the same 22 controls that were reset, so each control ends with a
				' permission built from this snapshot.
				.CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
				.CurrentValueTextBox.ControlPermissions.ApplyPermissionType()
				.EverRentedYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.LandValueTextBox.ControlPermissions.ApplyPermissionType()
				.OtherIncomeAmtTextBox.ControlPermissions.ApplyPermissionType()
				.OtherRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
				.OwnershipPercentTextBox.ControlPermissions.ApplyPermissionType()
				.PropertyExpenseDocYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.PropertyExpenseYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.PropertyImprovementYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.PurchaseDateDatePicker.ControlPermissions.ApplyPermissionType()
				.PurchasePriceTextBox.ControlPermissions.ApplyPermissionType()
				.RentAmtTextBox.ControlPermissions.ApplyPermissionType()
				.RentDaysTextBox.ControlPermissions.ApplyPermissionType()
				.ResidentDaysTextBox.ControlPermissions.ApplyPermissionType()
				.SharedOwnershipYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				.TaxRelationshipIDComboBox.ControlPermissions.ApplyPermissionType()
				.TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				.Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.MainDeleteButton.ControlPermissions.ApplyPermissionType()


			End With
		Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region


#Region "Save, Cancel and Delete Buttons"
	''' <summary>
	''' Saves only when Save's current permission is Enabled and Main_PreSave agrees. On success it
	''' follows one of three paths: with IsCloseOnSave it sets the dialog result to OK; otherwise,
	''' unless IsResetOnSave is set, it reloads the screen on the saved record; and with
	''' IsResetOnSave it reloads without carrying the id over. When both flags are set, the OK
	''' result is set and the reset reload also runs.
	''' </summary>
	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
		' When the permission check or Main_PreSave fails, r keeps this value but nothing reads
		' it.
		Dim r As Boolean = True  'Flag the result as TRUE by default
		With _cfg.Fields
			' AndAlso keeps Main_PreSave from running when Save is not Enabled, for example when
			' RefreshState made it read-only on a final return.
			If .MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then
				r = _cfg.DataBinder.Main_Save()  'If the save is successful then r = true
				' r And r equals r, so this branch runs only when Main_Save returned True.
				If r And r Then
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK
					ElseIf Not _cfg.IsResetOnSave Then
						'Setup fields for the newly saved record
						_cfg.IsInitialised = False
						' Copies the TaxPropertyID now on the fields into the spawn parameters, so
						' the Refresh that follows reloads the screen on that record.
						_cfg.SpawnParameters.TaxPropertyID = .TaxPropertyID

						_cfg.Refresh()
					End If
				End If
				' Independent of the block above: it runs on any successful save with
				' IsResetOnSave, and the reload does not carry the record id over.
				If r And r AndAlso _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If
			End If
		End With
	End Sub

	Public Sub CancelButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			'Set the dialog result
			_cfg.DialogForm.DialogResult = DialogResult.Cancel
			' The dialog result is set before Close so the caller sees Cancel; nothing checks
			' IsDirty, so unsaved edits are discarded without a prompt.
			_cfg.DialogForm.Close()
		End With
	End Sub

	''' <summary>
	''' Asks for a Yes/No confirmation and, only when the data binder reports a successful delete,
	''' sets the dialog result to OK. On No or on a failed delete the dialog stays open.
	''' </summary>
	Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
				' The delete permission is not rechecked here; when no TaxPropertyID exists,
				' Main_RefreshControlPermissions keeps the button Hidden.
				If _cfg.DataBinder.Delete() Then
					_cfg.DialogForm.DialogResult = DialogResult.OK
				End If
			End If
		End With
	End Sub
#End Region

End Class

End Namespace
