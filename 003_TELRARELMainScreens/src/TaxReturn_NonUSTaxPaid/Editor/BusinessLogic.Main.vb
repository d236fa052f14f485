' Handlers for the main tab: the add button that opens the non-US payment editor for this tax
' return, and the keyboard shortcuts. The shortcuts move focus, highlight the Save and Cancel
' buttons, or run their click handlers.
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports System.Windows.Forms

Namespace TaxReturn_NonUSTaxPaid.Editor

Partial Public Class BusinessLogic

	Public Sub MAIN_ADDTAXPAYMENT_NONUSBUTTON_Click(sender As System.Object, e As System.EventArgs)
		Dim screenFields as Fields = _cfg.Fields
		Dim screenResult As RalnoRo.WinForms.Layout.Screens.ScreenResult
		Dim spawnParameters as new TaxPayment_NonUS.Editor.SpawnParameters

		' The new payment is tied to this screen's tax return through TaxReturnID.
		spawnParameters.TaxReturnID = _cfg.Fields.TaxReturnID
		screenResult = RalnoRo.WinForms.Base.App.MainForm _
				.OpenDialog(GetType(TaxPayment_NonUS.Editor.Configuration), CType(spawnParameters, RalnoRo.WinForms.Interfaces.ISpawnParameters))
		' Unlike the grid's edit button, this does no partial grid reload. While answers are
		' unsaved, nothing is refreshed after the dialog closes.
		If Not _cfg.DataBinder.IsDirty Then
			If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
				_cfg.Refresh()
			End If
		End If
		
	End Sub


	Public Overloads Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
		Try

			With _cfg
			
				Select Case e.KeyCode
				
					Case Windows.Forms.Keys.F7
						' F7 and F8 differ only in the Boolean passed to SelectNextControl.
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
						
					Case Windows.Forms.Keys.F8
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
						
					Case Windows.Forms.Keys.F12
						_cfg.Fields.MainSaveButton.Highlight()
						
					Case Windows.Forms.Keys.S
						' Alt+S saves only when the Save button has Edit permission, the same
						' check MainSaveButton_Click makes. The button is selected before its
						' handler runs.
						If e.Alt Then
							If _cfg.Fields.MainSaveButton.ControlPermissions. _
								CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then
								
								_cfg.Fields.MainSaveButton.Select()
								_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
								
							End If
						End If
						
					Case Windows.Forms.Keys.F11
						_cfg.Fields.MainCancelButton.Highlight()
								
					Case Windows.Forms.Keys.C
						' Alt+C closes the screen through CancelButton_Click, and only when Cancel
						' has Edit permission.
						If e.Alt Then
							If _cfg.Fields.MainCancelButton.ControlPermissions. _
								CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then
								
								_cfg.Fields.MainCancelButton.Select()
								_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
								
							End If
						End If
								
				End Select
				
			End With
			
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As System.Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

End Class
End Namespace
