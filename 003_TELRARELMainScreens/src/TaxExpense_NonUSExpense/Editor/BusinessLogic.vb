' Holds the editor's event handling: keyboard shortcuts, field-change handlers, the save-button
' and delete-button permissions, and the required-field check. Edit handlers mark the data binder
' dirty and call `Main_RefreshControlPermissions`, which uses `Main_IsValid` to decide whether
' Save is available. A change of expense category reloads the expense-type list for that category.
' A change of tax return reads whether that return is final. A change of expense type looks up its
' "other" flag and calls `RefreshState`. Each handler wraps its work in a Try that routes
' `ScreenDataException` and other errors to `SetAbortAndClose`, then reports a critical screen
' error whenever the abort flag is set.
Imports TELRAREL.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Grid
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Logging
Imports TELRAREL.Common.Extensions
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Framework.CurrentItems

Namespace TaxExpense_NonUSExpense.Editor
Partial Public Class BusinessLogic

	''' <summary>
	''' Shared with the other partial files. It gives access to the fields, the data binder, the
	''' dialog form and the abort state.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Sub New(config As Configuration)

		_cfg = config

	End Sub

	''' <summary>
	''' F7 and F8 move focus from the active control through `SelectNextControl`, passing False and
	''' True respectively. F12 and F11 only highlight the Save and Cancel buttons. Alt+S and Alt+C
	''' select the button and call its click handler only when that button's current permission is
	''' Enabled.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)

		Try

			With _cfg

				If e.KeyCode = Keys.F7 Then

					_cfg.SelectNextControl(DirectCast(_cfg.Screen.ActiveControl, Control), False)

				ElseIf e.KeyCode = Keys.F8 Then

					_cfg.SelectNextControl(DirectCast(_cfg.Screen.ActiveControl, Control), True)

				ElseIf e.KeyCode = Keys.F12 Then

					_cfg.Fields.MainSaveButton.Highlight()

				ElseIf e.Alt And e.KeyCode = Keys.S Then

					If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						.Fields.MainSaveButton.Select()
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If

				ElseIf e.KeyCode = Keys.F11 Then

					_cfg.Fields.MainCancelButton.Highlight()

				ElseIf e.Alt And e.KeyCode = Keys.C Then

					If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						.Fields.MainCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If

				End If

			End With

		Catch ex1 As ScreenDataException

			_cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)

		Catch ex2 As Exception

			_cfg.SetAbortAndClose(ex2)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If

		End Try

	End Sub

	Public Sub ExpenseCategoryID_TextChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				' The type selection is cleared first, even when the category is cleared, so that
				' a type from the previous category never stays selected.
				.ExpenseTypeIDComboBox.SelectedValue = Nothing

				If .ExpenseCategoryID.HasValue Then

					.ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

					' Loads the expense types filtered by the new category and caches them in
					' `SCREENDATA`. An unsuccessful result is thrown as a `ScreenDataException`,
					' which the Catch below turns into an abort.
					SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.ExpenseType.Get(Nothing, .ExpenseCategoryID, False, Nothing)

					If Not SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Success Then
						Throw New ScreenDataException(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM, False, False)
					End If

					' The suppress flag is raised only while the combo is repopulated with type ID
					' and name columns.
					WFSV.IsSuppressEvents = True

					.ExpenseTypeIDComboBox.Initialize(SCREENDATA.ExpenseTypeIDComboBox_CACHEITEM.Data, ExpenseType.Fields.EXPENSETYPEID, ExpenseType.Fields.EXPENSETYPENAME)

					WFSV.IsSuppressEvents = False

				Else

					.ExpenseTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled

				End If

			End With

		Catch ex1 As ScreenDataException

			_cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)

		Catch ex2 As Exception

			_cfg.SetAbortAndClose(ex2)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If

		End Try

	End Sub

	Public Sub TaxReturnID_TextChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				If .TaxReturnID.HasValue Then

					' Reads the return's TAXRETURNSTATUSID_ISFINAL value. With no tax return the
					' flag is False, so the final-return locks in `RefreshState` do not apply.
					.TaxReturnStatusID_IsFinal = RENNONOR.DataLayer.TaxReturn_Simple.Get(.TaxReturnID, Nothing).GetSingleValue(Of Boolean)(TaxReturn_Simple.Fields.TAXRETURNSTATUSID_ISFINAL, True)

				Else

					.TaxReturnStatusID_IsFinal = False

				End If

			End With

		Catch ex1 As ScreenDataException

			_cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)

		Catch ex2 As Exception

			_cfg.SetAbortAndClose(ex2)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If

		End Try

	End Sub

	Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				' Marking the binder dirty before recomputing is what lets Save become available.
				' Save is enabled only when the data is both dirty and valid.
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.TextChange)

			End With

		Catch ex1 As ScreenDataException

			_cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)

		Catch ex2 As Exception

			_cfg.SetAbortAndClose(ex2)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If

		End Try

	End Sub

	Public Sub ExpenseAmtTextBox_TextChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.TextChange)

			End With

		Catch ex1 As ScreenDataException

			_cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)

		Catch ex2 As Exception

			_cfg.SetAbortAndClose(ex2)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If

		End Try

	End Sub

	Public Sub OtherExpenseTextTextBox_TextChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.TextChange)

			End With

		Catch ex1 As ScreenDataException

			_cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)

		Catch ex2 As Exception

			_cfg.SetAbortAndClose(ex2)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If

		End Try

	End Sub

	Public Sub ExpenseTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				' The other-expense text is cleared on every type change, whether a type was
				' chosen or removed.
				If Not .ExpenseTypeIDComboBox.SelectedValue.HasValue Then

					.OtherExpenseTextTextBox.Value = Nothing

				End If

				If .ExpenseTypeIDComboBox.SelectedValue.HasValue Then

					.OtherExpenseTextTextBox.Value = Nothing

				End If

				If .ExpenseTypeIDComboBox.SelectedValue.HasValue Then

					' `IsOther` comes from a fresh lookup of the selected type. With no selection
					' it is False, which drops the other-text requirement in `Main_IsValid`.
					.IsOther = RENNONOR.DataLayer.ExpenseType.Get(.ExpenseTypeIDComboBox.SelectedValue, Nothing, False, Nothing).GetSingleValue(Of Boolean)(ExpenseType.Fields.ISOTHER, True)

				Else

					.IsOther = False

				End If

				' This is called directly so the label's required-field asterisk follows the new
				' `IsOther` value.
				IsOther_TextChanged(sender, e)

				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.TextChange)

				' `RefreshState` runs last so that the state permissions reflect the new type
				' selection.
				RefreshState()

			End With

		Catch ex1 As ScreenDataException

			_cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)

		Catch ex2 As Exception

			_cfg.SetAbortAndClose(ex2)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If

		End Try

	End Sub

	Public Sub IsOther_TextChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				If .IsOther Then
					.OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: *"

				Else
					.OtherExpenseTextTextBox_Label.Caption = "Other Expense Description: "

				End If

			End With

		Catch ex1 As ScreenDataException

			_cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)

		Catch ex2 As Exception

			_cfg.SetAbortAndClose(ex2)

		Finally

			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If

		End Try

	End Sub

	''' <summary>
	''' Sets the modal permission layer of the three buttons. For example, if the data is dirty but
	''' the amount is empty, `Main_IsValid` is False and Save becomes Inactive. Cancel is always
	''' Enabled; its caption becomes "&amp;Cancel" only while the data is dirty. Delete is Enabled
	''' only when `TaxExpenseID` is set, that is, for a record that already exists.
	''' </summary>
	Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

		With _cfg.Fields

			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

			Dim userCanSave As Boolean = True

			If Not Main_IsValid() Then

				userCanSave = False

			End If

			'	*SET control's current state (enabled / disabled)

			If isDirty <> _isDirty Then

				' Keeps the dirty value seen on the last recompute.
				_isDirty = isDirty

			End If

			If isDirty AndAlso userCanSave <> False Then

				.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

			Else

				.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

			End If

			If Not isDirty Then

				.MainCancelButton.ResetCaption()

			Else

				.MainCancelButton.Caption = "&Cancel"

			End If

			.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

			If .TaxExpenseID IsNot Nothing Then

				.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

			Else

				.MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

			End If

		End With

	End Sub

	''' <summary>
	''' Returns False at the first missing required value. The order checked is category, tax
	''' return, currency, amount, other text and expense type. The other text is required only when
	''' `IsOther` is True. For example, a non-other type with empty other text still passes.
	''' </summary>
	Public Function Main_IsValid() As Boolean

		With _cfg.Fields

			'	Required text and 'combo' fields here

			If Not .ExpenseCategoryID.HasValue Then

				Return False

			End If

			If Not .TaxReturnID.HasValue Then

				Return False

			End If

			If Not .CurrencyIDComboBox.SelectedValue.HasValue Then

				Return False

			End If

			If .ExpenseAmtTextBox.Value Is Nothing Then

				Return False

			End If

			If .IsOther AndAlso .OtherExpenseTextTextBox.Value Is Nothing Then

				Return False

			End If

			If Not .ExpenseTypeIDComboBox.SelectedValue.HasValue Then

				Return False

			End If

		End With

		Return True

	End Function

End Class
End Namespace
