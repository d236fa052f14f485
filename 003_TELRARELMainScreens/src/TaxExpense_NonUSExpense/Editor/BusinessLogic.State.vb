' Works out the editor's current state from its fields and turns that state into enabled or
' disabled controls. `RefreshState` first captures a `State`, then resets the state permission of
' six controls. It then marks some of them Disabled according to the state's flags and applies the
' result to each control. `ExpenseTypeIDComboBox_SelectedValueChanged` calls it so that the
' permissions follow changes in the expense type. Any exception closes the screen through the
' configuration's abort path.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security

Namespace TaxExpense_NonUSExpense.Editor
Partial Public Class BusinessLogic

	''' <summary>
	''' Holds the snapshot taken by the last `RefreshState` call. It stays Nothing until that method
	''' has run once.
	''' </summary>
	Private _currentState As State

	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property

	''' <summary>
	''' The `State` arguments are, in order: no `TaxExpenseID` yet, `TaxExpenseID` present, and
	''' expense type missing or not "other". The last two are `HasProformaData` exactly True and tax
	''' return final exactly True. The third argument is True when nothing is selected, or when the
	''' selected row's ISOTHER value is not exactly True. For example, a selected type whose ISOTHER
	''' is False gives True.
	''' </summary>
	Protected Function GetState() As State

		With _cfg.Fields

			Return New State(Not .TaxExpenseID.HasValue, .TaxExpenseID.HasValue, Not .ExpenseTypeIDComboBox.SelectedValue.HasValue OrElse Not ExactMatch(.ExpenseTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(ExpenseType.Fields.ISOTHER), True), ExactMatch(.HasProformaData, True), ExactMatch(.TaxReturnStatusID_IsFinal, True))

		End With

	End Function

	Public Sub RefreshState()

		Try

			With _cfg.Fields
				_currentState = GetState()

				' Resetting first means a Disabled flag left by an earlier refresh does not stick
				' once its condition no longer holds.
				.MainSaveButton.ControlPermissions.ResetState()
				.MainDeleteButton.ControlPermissions.ResetState()
				.CurrencyIDComboBox.ControlPermissions.ResetState()
				.ExpenseAmtTextBox.ControlPermissions.ResetState()
				.OtherExpenseTextTextBox.ControlPermissions.ResetState()
				.ExpenseTypeIDComboBox.ControlPermissions.ResetState()

				' The conditions below can only set Disabled, never re-enable. Several checks on
				' the same control therefore act as an OR. For example, the expense type combo is
				' disabled when editing, when proforma data exists, or when the tax return is
				' final.
				If _currentState.TaxReturnStatusID_IsFinal Then

					.CurrencyIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

				End If

				If _currentState.TaxReturnStatusID_IsFinal Then

					.ExpenseAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

				End If

				If _currentState.Edit Then

					.ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

				End If

				If _currentState.HasProformaData Then

					.ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

				End If

				If _currentState.TaxReturnStatusID_IsFinal Then

					.ExpenseTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

				End If

				If _currentState.Edit Then

					.OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

				End If

				If _currentState.ExpenseTypeID_IsNotOther Then

					.OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

				End If

				If _currentState.HasProformaData Then

					.OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

				End If

				If _currentState.TaxReturnStatusID_IsFinal Then

					.OtherExpenseTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

				End If

				' A final tax return locks the record completely, so Save and Delete are disabled
				' here as well as the input fields.
				If _currentState.TaxReturnStatusID_IsFinal Then

					.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
					.MainDeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

				End If

				' Nothing changes on screen until `ApplyPermissionType` runs, so every flag must
				' be set before these calls.
				.CurrencyIDComboBox.ControlPermissions.ApplyPermissionType()
				.ExpenseAmtTextBox.ControlPermissions.ApplyPermissionType()
				.OtherExpenseTextTextBox.ControlPermissions.ApplyPermissionType()
				.ExpenseTypeIDComboBox.ControlPermissions.ApplyPermissionType()

				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.MainDeleteButton.ControlPermissions.ApplyPermissionType()

			End With

		Catch ex1 As ScreenDataException

			_cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)

		Catch ex2 As Exception

			_cfg.SetAbortAndClose(ex2)

		Finally

			' The check reads the configuration's abort flag, so it also reports an abort that was
			' set before this call.
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If

		End Try

	End Sub

End Class
End Namespace
