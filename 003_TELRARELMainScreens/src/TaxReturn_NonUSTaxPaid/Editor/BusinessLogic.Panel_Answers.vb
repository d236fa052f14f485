Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_NonUSTaxPaid.Editor

Partial Public Class BusinessLogic


''' <summary>
''' Each answer combo handler marks the data dirty before calling Main_RefreshControlPermissions,
''' which reads that flag. It then calls RefreshState to recompute the state permissions from the
''' new answers. Failures end in the same abort and report path as the other handlers.
''' </summary>
Public Sub NonUSTaxReturnFileYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

	Try

		With _cfg.Fields

			' Must come before Main_RefreshControlPermissions, which compares this flag with the
			' last one it saw.
			_cfg.DataBinder.IsDirty = True

			' DataAction leaves the combos' modal permissions as they are, so the user can keep
			' answering.
			Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataAction)

			RefreshState()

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


Public Sub NonUSTaxReturnYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

	Try

		With _cfg.Fields

			Dim selectedValue As Integer?

			' SelectedValue is read into a nullable Integer, so an empty combo gives no value.
			selectedValue = .NonUSTaxReturnYNAnswerIDComboBox.SelectedValue
			' In both branches the file-answer combo is cleared. If this combo is emptied, the
			' file combo gets the same empty value; if an answer is picked, the file combo is set
			' to Nothing.
			If Not selectedValue.HasValue Then
				.NonUSTaxReturnFileYNAnswerIDComboBox.SelectedValue = selectedValue
			End If

			selectedValue = .NonUSTaxReturnYNAnswerIDComboBox.SelectedValue
			If selectedValue.HasValue Then
				.NonUSTaxReturnFileYNAnswerIDComboBox.SelectedValue = Nothing
			End If

			_cfg.DataBinder.IsDirty = True

			Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataAction)

			RefreshState()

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


Public Sub NonUSTaxYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

	Try

		With _cfg.Fields

			_cfg.DataBinder.IsDirty = True

			Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.DataAction)

			RefreshState()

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
