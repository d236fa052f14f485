' Validates and saves the project editor's field values, with both methods reading the shared
' _cfg.Fields. Main_PreSave checks two numeric fields against their minimums and returns True only
' when neither fails. Main_Save passes the field values to DataLayer.Project.Save. On success it
' stores the returned ID and clears IsDirty; otherwise it shows the user an error message.
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Interfaces
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace Project.Editor
	Partial Public Class DataBinder

#Region "Public methods"


		''' <summary>
		''' This method is the screen pre-save method. Add pre-save validations in this method.
		''' </summary>
		Public Function Main_PreSave() As Boolean

			With _cfg.Fields

				Dim lst As New List(Of String)

				' An empty (Nothing) value skips the check, so only a filled-in value below
				' MinValue fails; for example, with MinValue 1, a value of 0 adds a message.
				If .CCHFormIDTextBox.Value IsNot Nothing AndAlso .CCHFormIDTextBox.Value < .CCHFormIDTextBox.MinValue Then lst.Add(String.Format("* CCH Form ID is less than the minimum value ({0})", .CCHFormIDTextBox.MinValue))
				If .FormQtyTextBox.Value IsNot Nothing AndAlso .FormQtyTextBox.Value < .FormQtyTextBox.MinValue Then lst.Add(String.Format("* Form Qty Per Year is less than the minimum value ({0})", .FormQtyTextBox.MinValue))

				If lst.Count > 0 Then
					' All failures are shown together in one box, one per line.
					MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, lst), False)
				End If

				Return lst.Count = 0

			End With

		End Function

		Public Function Main_Save() As Boolean

			With _cfg.Fields

				'Call save method
				Dim r As ProcResult = DataLayer.Project.Save(.CCHFormIDTextBox.Value, _
																											.FilingMethodIDComboBox.SelectedValue, _
																											.FormQtyTextBox.Value, _
																											.ParentProjectIDComboBox.SelectedValue, _
																											.ProjectComplexityIDComboBox.SelectedValue, _
																											.ProjectID, _
																											.ProjectNameTextBox.Value, _
																											.ProjectTypeIDComboBox.SelectedValue, _
																											.TaxYearFromComboBox.SelectedValue, _
																											.TaxYearToComboBox.SelectedValue, _
																											.ProjectComplexityNotesTextBox.Value, _
																											.ClientID, _
																											.IsUrgentCheckBox.IsChecked.Value, _
																											.NotesTextBox.Value, _
																											.LegacyProjectID)
				'Set data values
				If r.Success Then
					' The returned value becomes the field set's ProjectID after a successful
					' save.
					.ProjectID = r.ReturnValue
					IsDirty = False
				Else
					' Validation failures are only shown to the user, while other failures are
					' also logged.
					If r.IsNotValidation Then
						MainForm.LogScreenProcResultError(r)
					End If
					MessageBoxHelper.ShowOK(r.UserErrorMessage(Nothing, Nothing), False)
				End If

				' This flag is copied from the result whether the save succeeded or failed.
				_cfg.HasRowVersionValidation = r.HasRowVersionValidation

				Return r.Success

			End With

		End Function

#End Region

	End Class

End Namespace
