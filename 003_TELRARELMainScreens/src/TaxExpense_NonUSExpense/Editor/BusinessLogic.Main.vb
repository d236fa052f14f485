' Handles the editor's Save, Cancel and Delete buttons. Saving runs only while the save button's
' current permission is Enabled, and `Main_Save` runs only after `Main_PreSave` returns True.
' After a successful save, one of three things happens: the dialog closes with OK, the screen
' reloads the saved record, or the screen resets to a fresh state. Delete asks the user to confirm
' first and sets OK only when the data binder reports success.
Imports TELRAREL.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Grid
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Extensions
Imports TELRAREL.Common.Logging
Imports TELRAREL.Common.DAL.Framework.CurrentItems

Namespace TaxExpense_NonUSExpense.Editor
Partial Public Class BusinessLogic

	Private _isDirty As Boolean

	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

		Dim resultIsSuccessful As Boolean = True

		With _cfg.Fields

			' This guard lets the Alt+S shortcut in `KeyDown` call this handler directly without
			' saving through a disabled or inactive button.
			If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

				If _cfg.DataBinder.Main_PreSave() Then

					Dim isSuccessful As Boolean = _cfg.DataBinder.Main_Save()

					If isSuccessful And resultIsSuccessful Then
						If _cfg.IsCloseOnSave Then
							_cfg.DialogForm.DialogResult = DialogResult.OK
						Else
							' With neither close-on-save nor reset-on-save, the screen reloads the
							' same record. It clears `IsInitialised` and copies `TaxExpenseID`
							' into the spawn parameters before `Refresh`. For a new record, this
							' is presumably the ID the save has just filled in.
							If _cfg.IsResetOnSave = False Then
								_cfg.IsInitialised = False
								_cfg.SpawnParameters.TaxExpenseID = .TaxExpenseID
								_cfg.Refresh()
							End If

						End If
					End If

					' Reset-on-save refreshes with `IsInitialised` cleared but does not pass the
					' record ID on. It is checked even when close-on-save is set, so both flags
					' together both set OK and refresh.
					If isSuccessful And resultIsSuccessful Then
						If _cfg.IsResetOnSave = True Then
							_cfg.IsInitialised = False
							_cfg.Refresh()
						End If
					End If

				End If

			End If

		End With

	End Sub

	Public Sub CancelButton_Click(sender As Object, e As EventArgs)

		With _cfg.Fields

			_cfg.DialogForm.DialogResult = DialogResult.Cancel
			_cfg.DialogForm.Close()

		End With

	End Sub

	Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

		With _cfg.Fields

			Dim userResponse As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)

			If userResponse = DialogResult.Yes Then

				' A failed delete leaves the dialog open and its result unchanged.
				If _cfg.DataBinder.Delete() Then

					_cfg.DialogForm.DialogResult = DialogResult.OK

				End If

			End If

		End With

	End Sub

End Class
End Namespace
