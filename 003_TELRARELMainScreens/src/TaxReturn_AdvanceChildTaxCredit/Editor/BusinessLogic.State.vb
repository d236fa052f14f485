' Derives a State snapshot from the current field values and turns it into permissions for the
' save button, the answer combobox and the add button. RefreshState resets each control's state
' permission, lets every matching condition overwrite it, then applies the result, so it must run
' after any field change that feeds GetState. Errors abort and close the screen through the
' configuration.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace TaxReturn_AdvanceChildTaxCredit.Editor

    Partial Public Class BusinessLogic

        ''' <summary>
        ''' Builds the flags positionally, so their order must match the State constructor. The
        ''' answer flag is true when nothing is selected or the selected row's ISYES field is not
        ''' True, and OrElse keeps SelectedDataRow from being read when no value is selected.
        ''' Example: a selected answer whose ISYES is False gives a true flag, which hides the add
        ''' button.
        ''' </summary>
        Protected Function GetState() As State

            Dim fields = _cfg.Fields
            Dim result As New State(
                        Not fields.TaxReturnID.HasValue, 'New Record
                        Not fields.AdvanceChildTaxCreditYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not fields.AdvanceChildTaxCreditYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(TELRAREL.Common.DAL.Silos.YNAnswer.Fields.ISYES).ExactMatch(True),
                        fields.TaxReturnID.HasValue, 'Edit Record
                        fields.HasTaxAdvanceChildTaxCredit.ExactMatch(False),
                        fields.IsNotValidNationality.ExactMatch(True),
                        fields.TaxReturnStatusID_IsFinal.ExactMatch(True),
                        fields.VersionNo.ExactMatch(1))

            Return result

        End Function

        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    ' Stored in _currentState so CurrentState exposes the snapshot last applied.
                    _currentState = GetState()

                    ' Resetting first means a condition that no longer holds stops restricting the
                    ' control.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .AdvanceChildTaxCreditYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .Main_AddTaxAdvanceChildTaxCreditButton.ControlPermissions.ResetState()

                    ' An invalid nationality, a final return status or version 1 each makes the
                    ' combobox and the save button EnabledELA; since they all assign the same
                    ' value, their order does not matter.
                    If _currentState.IsNotValidNationality Then
                        .AdvanceChildTaxCreditYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledELA
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .AdvanceChildTaxCreditYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledELA
                    End If
                    If _currentState.VersionNoEquals1 Then
                        .AdvanceChildTaxCreditYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledELA
                    End If
                    If _currentState.IsNotValidNationality Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledELA
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledELA
                    End If
                    If _currentState.VersionNoEquals1 Then
                        .MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.EnabledELA
                    End If
                    ' The add button is hidden when the answer is not Yes, or under any of the
                    ' three locking conditions.
                    If _currentState.AdvanceChildTaxCreditYNAnswerID_IsNotYes Then
                        .Main_AddTaxAdvanceChildTaxCreditButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
                    End If
                    If _currentState.IsNotValidNationality Then
                        .Main_AddTaxAdvanceChildTaxCreditButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
                    End If
                    If _currentState.TaxReturnStatusID_IsFinal Then
                        .Main_AddTaxAdvanceChildTaxCreditButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
                    End If
                    If _currentState.VersionNoEquals1 Then
                        .Main_AddTaxAdvanceChildTaxCreditButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
                    End If

                    .AdvanceChildTaxCreditYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .Main_AddTaxAdvanceChildTaxCreditButton.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Checked in Finally, so a pending abort flag raises the critical error whether or
                ' not this call threw.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

    End Class

End Namespace
