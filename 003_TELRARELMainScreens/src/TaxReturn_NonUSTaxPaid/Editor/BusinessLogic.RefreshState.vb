' Turns the screen's fields and answers into a State, then turns that State into state permissions
' for the three answer combos, the add button and Save. RefreshState stores the State in
' _currentState, which CurrentState returns. The grid's state permission is set separately by
' RefreshState_Grid, which builds its own State.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos

Namespace TaxReturn_NonUSTaxPaid.Editor

Partial Public Class BusinessLogic

Protected Function GetState() As State

	Dim screenFields as Fields = _cfg.Fields

	' Nine flags are passed in order. No tax return id, has an id, HasTaxPayment_NonUS matches
	' False, IsNotValidNationality matches True, file answer not No with VersionNo of 4 or more.
	' Then return answer not Yes, tax answer not Yes with VersionNo below 4, final status, and
	' VersionNo below 4. An empty combo counts as "not Yes"/"not No". AndAlso reads
	' SelectedDataRow only when a value is selected.
	Return New State(Not screenFields.TaxReturnID.HasValue _
					 , screenFields.TaxReturnID.HasValue _
					 , GeneralHelpers.ExactMatch(screenFields.HasTaxPayment_NonUS, New Boolean?(False)) _
					 , GeneralHelpers.ExactMatch(screenFields.IsNotValidNationality, New Boolean?(True)) _
					 , ((Not (screenFields.NonUSTaxReturnFileYNAnswerIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch( _
						 screenFields.NonUSTaxReturnFileYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)( _
																			YNAnswer.Fields.ISNO), New Boolean?(True)))) _
						 AndAlso (GeneralHelpers.GreaterThanOrEqual(screenFields.VersionNo, New Integer?(4)))) _
					 , Not _
						 (screenFields.NonUSTaxReturnYNAnswerIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch( _
						  screenFields.NonUSTaxReturnYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)( _
																							YNAnswer.Fields.ISYES), _
						  New Boolean?(True))) _
					 , ((Not (screenFields.NonUSTaxYNAnswerIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch( _
						 screenFields.NonUSTaxYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)( _
					   YNAnswer.Fields.ISYES), _
					   New Boolean?(True)))) AndAlso (GeneralHelpers.LessThan(screenFields.VersionNo, New Integer?(4)))) _
				  , GeneralHelpers.ExactMatch(screenFields.TaxReturnStatusID_IsFinal, new Boolean?(True)) _
				  , GeneralHelpers.LessThan(screenFields.VersionNo, new Integer?(4)) _
				  )
End Function

Public Sub RefreshState()

	Try

		With _cfg.Fields

			_currentState = GetState()

			' All five are reset before the rules run, so each call reflects only the current
			' answers.
			.MainSaveButton.ControlPermissions.ResetState()
			.NonUSTaxReturnFileYNAnswerIDComboBox.ControlPermissions.ResetState()
			.NonUSTaxReturnYNAnswerIDComboBox.ControlPermissions.ResetState()
			.NonUSTaxYNAnswerIDComboBox.ControlPermissions.ResetState()
			.Main_AddTaxPayment_NonUSButton.ControlPermissions.ResetState()

			' Several conditions can target the same control, but for a given control they all set
			' the same value: View for the combos and Save, Deny for the add button. Their order
			' therefore does not matter. Example: VersionNo 3 with no tax answer gives a View file
			' combo and a Deny add button.
			If _currentState.IsNotValidNationality then
				.NonUSTaxReturnFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.NonUSTaxReturnYNAnswerID_IsNotYes then
				.NonUSTaxReturnFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.TaxReturnStatusID_IsFinal then
				.NonUSTaxReturnFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.VersionNo_LessThan4 then
				.NonUSTaxReturnFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.IsNotValidNationality then
				.NonUSTaxReturnYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.TaxReturnStatusID_IsFinal then
				.NonUSTaxReturnYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.IsNotValidNationality then
				.NonUSTaxYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.TaxReturnStatusID_IsFinal then
				.NonUSTaxYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.IsNotValidNationality then
				.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.TaxReturnStatusID_IsFinal then
				.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.View
			End If
			If _currentState.IsNotValidNationality then
				.Main_AddTaxPayment_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Deny
			End If
			' The add button is denied by the file answer from version 4 on, and by the tax answer
			' below version 4.
			If _currentState.NonUSTaxReturnFileYNAnswerID_IsNotNo_VersionGreaterEqual4 then
				.Main_AddTaxPayment_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Deny
			End If
			If _currentState.NonUSTaxYNAnswerID_IsNotYes_VersionNoLessThan4 then
				.Main_AddTaxPayment_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Deny
			End If
			If _currentState.TaxReturnStatusID_IsFinal then
				.Main_AddTaxPayment_NonUSButton.ControlPermissions.StatePermissionType = PermissionType.Deny
			End If

			' The new state values take effect only when they are applied here.
			.NonUSTaxReturnFileYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.NonUSTaxReturnYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.NonUSTaxYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
			.Main_AddTaxPayment_NonUSButton.ControlPermissions.ApplyPermissionType()
			.MainSaveButton.ControlPermissions.ApplyPermissionType()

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
