' Save and Cancel handlers for the screen. Save runs only with Edit permission and a successful
' data binder pre-save and custom pre-save. After a successful save it either closes the dialog
' with OK or marks the screen not initialised and refreshes it. Cancel closes with Cancel, which
' makes the add and edit handlers skip their reload unless the result reports row-version
' validation.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.Structures
Imports System.Windows.Forms

Namespace TaxReturn_NonUSTaxPaid.Editor

Partial Public Class BusinessLogic


	Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

		Dim validate As Boolean = True

		With _cfg.Fields

			If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then

				If _cfg.DataBinder.Main_PreSave() Then

					Try
						' A failed custom pre-save shows its message, if any, and stops the save;
						' an exception is logged and also stops it.
						_cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
						If Not _cfg.CustomMethodResult.Success Then
							If _cfg.CustomMethodResult.HasMessage Then
								MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
							End If
							Return
						End If
					Catch ex As System.Exception
						MainForm.LogCustomMethodException(ex,
						  "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\TaxReturn_NonUSTaxPaid\TaxReturn_NonUSTaxPaid.Editor\BusinessLogic.vb",
						  "MainSaveButton_Click")
						Return
					End Try

					Dim dataSaved As Boolean = _cfg.DataBinder.Main_Save()

					' validate is always True, so only dataSaved decides.
					If dataSaved And validate Then

						If _cfg.IsCloseOnSave Then
							_cfg.DialogForm.DialogResult = DialogResult.OK
						Else
							If _cfg.IsResetOnSave = False Then
								' Clearing IsInitialised makes RefreshGrids_MainTab rebind the
								' grid on the next refresh. The saved TaxReturnID is passed on so
								' the reloaded screen shows the same return.
								_cfg.IsInitialised = False
								_cfg.SpawnParameters.TaxReturnID = .TaxReturnID
								_cfg.Refresh()
							End If
						End If
					End If

					If dataSaved And validate Then
						' If both close-on-save and reset-on-save are set, the dialog result is
						' set to OK and the screen is still refreshed here.
						If _cfg.IsResetOnSave Then
							_cfg.IsInitialised = False
							_cfg.Refresh()
						End If
					End If

				End If

			End If

		End With

	End Sub


	Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
		With _cfg.Fields
		' Unsaved changes are dropped without asking.
		_cfg.DialogForm.DialogResult = DialogResult.Cancel
		_cfg.DialogForm.Close()
		End With
	End Sub


End Class
End Namespace
