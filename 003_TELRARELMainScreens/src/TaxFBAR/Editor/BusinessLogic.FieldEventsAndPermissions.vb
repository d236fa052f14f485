' Event handlers for the tax FBAR editor screen, plus the routine that decides which of the main
' buttons can be used. When a controlling field changes, the selection handlers clear the fields
' that depend on it, mark the bound data as changed, recompute button permissions and then call
' RefreshState. The flag handlers only rewrite label captions. Every handler turns any exception
' into an abort through _cfg.SetAbortAndClose, and its Finally block passes _cfg to
' MainForm.ScreenCriticalError once that abort flag is set. Main_RefreshControlPermissions reads
' the shared DataBinder.IsDirty flag and Main_IsValid, so callers must set IsDirty before calling
' it.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures

Namespace TaxFBAR.Editor

    Partial Public Class BusinessLogic


        ''' <summary>
        ''' Resets the SIP criteria answer whenever the UK contract-based group pension answer
        ''' changes, then marks the screen dirty and refreshes it.
        ''' </summary>
        Public Sub UKContractBasedGroupPensionYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' This test and the opposite test below cover both outcomes, so the SIP
                    ' criteria answer is cleared whether or not a value is now selected.
                    If .UKContractBasedGroupPensionYNAnswerIDComboBox.SelectedValue Is Nothing Then
                        .SIPCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .UKContractBasedGroupPensionYNAnswerIDComboBox.SelectedValue IsNot Nothing Then
                        .SIPCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    ' IsDirty must be set before Main_RefreshControlPermissions runs, because that
                    ' method reads it to decide whether Save is enabled.
                    _cfg.DataBinder.IsDirty = True
                    ' Passing UserInteractionType.None rebuilds the button permissions from the
                    ' current field values, not from a specific user action.
                    Main_RefreshControlPermissions(UserInteractionType.None)

                    ' RefreshState runs last, so it sees the cleared dependent field and the
                    ' permissions already updated.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException carries a parameter text and a user-facing message, and
                ' both are passed on along with the exception. Any other exception is passed on by
                ' itself in the next handler.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This runs on normal exit too, so the screen closes with a critical error
                ' whenever the abort flag is set once the handler finishes.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Each edit to the year-end balance marks the data dirty, so Save can become enabled if
        ''' Main_IsValid also passes.
        ''' </summary>
        Public Sub YearEndBalanceTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Only the two joint-holder label captions change here. The dirty flag and the button
        ''' permissions are left as they are.
        ''' </summary>
        Public Sub IsJointAccountWithOthers_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' GetValueOrDefault turns an unset nullable Boolean into False. A null flag
                    ' therefore gets the caption without the trailing asterisk, exactly like an
                    ' explicit False.
                    If .IsJointAccountWithOthers.GetValueOrDefault = True Then
                        .JointAccountHolderRelationshipTextTextBox_Label.Caption = "Joint Account Holder Relationship: *"
                    Else
                        .JointAccountHolderRelationshipTextTextBox_Label.Caption = "Joint Account Holder Relationship: "
                    End If

                    If .IsJointAccountWithOthers.GetValueOrDefault = True Then
                        .JointAccountHolderTextTextBox_Label.Caption = "Joint Account Holder Names: *"
                    Else
                        .JointAccountHolderTextTextBox_Label.Caption = "Joint Account Holder Names: "
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Applies the same asterisk rule as the joint-account handler to all five
        ''' signature-authority labels, driven by the single IsSignatureAuthority flag.
        ''' </summary>
        Public Sub IsSignatureAuthority_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Each caption pair differs only by the trailing " *". For example, a null or
                    ' False flag gives "Signature Authority SSN or EIN: ", while True gives
                    ' "Signature Authority SSN or EIN: *".
                    If .IsSignatureAuthority.GetValueOrDefault = True Then
                        .SignatureAuthorityFirstNameTextBox_Label.Caption = "Signature Authority First Name: *"
                    Else
                        .SignatureAuthorityFirstNameTextBox_Label.Caption = "Signature Authority First Name: "
                    End If

                    If .IsSignatureAuthority.GetValueOrDefault = True Then
                        .SignatureAuthorityNameTextBox_Label.Caption = "Signature Authority Last Name / Organization: *"
                    Else
                        .SignatureAuthorityNameTextBox_Label.Caption = "Signature Authority Last Name / Organization: "
                    End If

                    If .IsSignatureAuthority.GetValueOrDefault = True Then
                        .SignatureAuthorityRefTextBox_Label.Caption = "Signature Authority SSN or EIN: *"
                    Else
                        .SignatureAuthorityRefTextBox_Label.Caption = "Signature Authority SSN or EIN: "
                    End If

                    If .IsSignatureAuthority.GetValueOrDefault = True Then
                        .SignatureAuthorityRefTypeIDComboBox_Label.Caption = "Signature Authority Ref Type: *"
                    Else
                        .SignatureAuthorityRefTypeIDComboBox_Label.Caption = "Signature Authority Ref Type: "
                    End If

                    If .IsSignatureAuthority.GetValueOrDefault = True Then
                        .SignatureAuthorityRelationshipTextTextBox_Label.Caption = "Signature Authority Relationship: *"
                    Else
                        .SignatureAuthorityRelationshipTextTextBox_Label.Caption = "Signature Authority Relationship: "
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Changing the FBAR account type clears all thirteen fields that depend on it, refreshes
        ''' the screen, and then runs the custom UpdateTaxPreferredSavingsAccountTypeID step.
        ''' </summary>
        Public Sub FBARAccountTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Each Is Nothing / IsNot Nothing pair clears its target whatever the new
                    ' account type is. A dependent field is therefore never left holding a value
                    ' chosen for the previous type.
                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .ClosedThisYearYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .ClosedThisYearYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .EarntInterestIncomeYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .EarntInterestIncomeYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .HighestPeakBalanceTextBox.Value = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .HighestPeakBalanceTextBox.Value = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .LifeInsuranceTypeIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .LifeInsuranceTypeIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .OpenedThisYearYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .OpenedThisYearYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .OtherFBARAccountTypeNameTextBox.Value = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .OtherFBARAccountTypeNameTextBox.Value = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .PensionTypeIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .PensionTypeIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .SIPCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .SIPCriteriaYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .SIPTypeIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .SIPTypeIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .YearEndBalanceTextBox.Value = Nothing
                    End If

                    If .FBARAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .YearEndBalanceTextBox.Value = Nothing
                    End If

                    ' The dirty flag and the permission refresh come after all thirteen clears, so
                    ' the Save state reflects the emptied fields.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)

                    RefreshState()

                    ' The custom method runs after the clears and RefreshState, and it receives
                    ' the original sender and event arguments. Its result is stored on _cfg, where
                    ' the checks below read it.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateTaxPreferredSavingsAccountTypeID(sender, e)
                    ' The exception case is checked first. A result that is a ScreenDataException
                    ' is rethrown, caught by the handler below and turned into an abort, and its
                    ' message box is never shown.
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    End If
                    ' A result that is not an error may still carry a message for the user, which
                    ' is shown in an OK box before the handler returns.
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Changing the tax-preferred savings account type clears the six account-detail answers
        ''' that depend on it, then marks the data dirty and refreshes, in the same order as the
        ''' FBAR account type handler.
        ''' </summary>
        Public Sub TaxPreferredSavingsAccountTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' As in the other handlers, each pair of opposite tests means every listed
                    ' answer is cleared on any change, including a change to no selection.
                    If .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .AccountHoldsYearEndCashYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .AccountIncludesSharesYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .CanadianRESPThresholdYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .CanadianRESPThresholdYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .CanadianTFSATypeIDComboBox.SelectedValue = Nothing
                    End If

                    If .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .CanadianTFSATypeIDComboBox.SelectedValue = Nothing
                    End If

                    If .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .OtherAccountMedicalYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .OtherAccountMedicalYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue Is Nothing Then
                        .UKCashISAYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    If .TaxPreferredSavingsAccountTypeIDComboBox.SelectedValue IsNot Nothing Then
                        .UKCashISAYNAnswerIDComboBox.SelectedValue = Nothing
                    End If

                    ' IsDirty is set unconditionally, even when the new value matches the old one.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.None)

                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Recomputes the modal permissions of the Save, Cancel and Delete buttons from the dirty
        ''' flag, Main_IsValid and whether a TaxFBARID exists. The handlers above call it after each
        ''' field change.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.None, Optional gridName As String = Nothing)
            Static lastIsDirty As Boolean
            With _cfg.Fields
                ' The dirty flag comes from the shared DataBinder, so the result depends on
                ' callers having set IsDirty first.
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isValid As Boolean = True

                ' isValid starts as True and only a failing Main_IsValid check clears it.
                If Not Main_IsValid() Then
                    isValid = False
                End If

                If isDirty <> lastIsDirty Then
                    lastIsDirty = isDirty
                End If

                ' Save is enabled only when both conditions hold. For example, dirty = True with a
                ' failed validation gives Disabled, and clean data gives Disabled whatever the
                ' validation result.
                If isDirty AndAlso isValid <> False Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' With no pending changes the Cancel button gets its default caption back.
                ' Otherwise it shows "&Cancel", where the ampersand makes C the WinForms access
                ' key.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                ' Cancel stays enabled in every state, so the user can always leave the editor.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                ' Delete is allowed only when a record identifier exists, so it stays disabled for
                ' a record that has no TaxFBARID yet.
                If .TaxFBARID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
            End With
        End Sub

    End Class

End Namespace
