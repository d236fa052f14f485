' Works out which fields of the account editor may be edited, from the record's current answers,
' and pushes the result onto the controls. RefreshState runs in three phases inside one With block
' over _cfg.Fields: it takes a state snapshot through GetState and resets the state permission of
' the two main buttons and every listed field, then runs a flat list of If rules that can only set
' fields to Disabled, then calls ApplyPermissionType on each control. The snapshot is kept in the
' shared _currentState field. Any exception is handed to _cfg.SetAbortAndClose, and the Finally
' block sends the screen to MainForm.ScreenCriticalError whenever _cfg reports an abort.
Imports TELRAREL.Common
Imports TELRAREL.Main
Imports TELRAREL.Main.Screens.TaxFBAR.Editor
Imports System.ComponentModel
Imports RalnoRo.SharedBase.Structures.CacheManagers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Security
Imports RalnoRo.WinForms.Screens.Base
Imports RalnoRo.SharedBase

Namespace TaxFBAR.Editor
    Partial Public Class BusinessLogic

#Region "Main UI Evaluation"

        ''' <summary>
        ''' Rebuilds the enabled or disabled state of every dependent field from scratch on each
        ''' call, so it can be called again after any answer changes without tracking what was
        ''' disabled before. It changes no field values. It only alters permissions, so a disabled
        ''' field keeps whatever value it already held.
        ''' </summary>
        Public Sub RefreshState()
            ' The whole evaluation sits inside one Try so that a failure in GetState, in any rule
            ' or in any apply call is routed to the abort handling below instead of escaping to
            ' the caller.
            Try

                ' Every control touched below is reached through _cfg.Fields, so the same field
                ' set is reset, evaluated and applied.
                With _cfg.Fields

                    ' The state is captured once, before any rule runs. Every condition below
                    ' reads this same snapshot, so all rules in one pass agree on the answers they
                    ' see, even where several rules feed the same control.
                    _currentState = Me.GetState
                    ' The main Save and Delete buttons are reset and applied like the fields, but
                    ' no rule below targets them, so their outcome here comes only from the reset
                    ' and apply calls themselves.
                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()

                    ' The rules further down only ever assign PermissionType.Disabled and never
                    ' assign an enabling value. Any return of a field to its non-disabled state on
                    ' a later refresh has to come from this reset step, which is why every field
                    ' is reset before any rule runs.
                    .AccountCashAmtTextBox.ControlPermissions.ResetState()
                    .AccountHoldsYearEndCashYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .AccountIncludesSharesYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .AccountRefTextBox.ControlPermissions.ResetState()

                    .BankNameTextBox.ControlPermissions.ResetState()
                    .CanadianRESPThresholdYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .CanadianTFSATypeIDComboBox.ControlPermissions.ResetState()
                    .CloseDateDatePicker.ControlPermissions.ResetState()
                    .ClosedThisYearYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .CountryIDComboBox.ControlPermissions.ResetState()
                    .EarntInterestIncomeYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .HighestPeakBalanceTextBox.ControlPermissions.ResetState()
                    .JointAccountHolderRelationshipTextTextBox.ControlPermissions.ResetState()
                    .JointAccountHolderTextTextBox.ControlPermissions.ResetState()
                    .LifeInsuranceTypeIDComboBox.ControlPermissions.ResetState()
                    .OpenDateDatePicker.ControlPermissions.ResetState()
                    .OpenedThisYearYNAnswerIDComboBox.ControlPermissions.ResetState()

                    .OtherAccountCriteriaYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .OtherAccountMedicalYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .OtherFBARAccountTypeNameTextBox.ControlPermissions.ResetState()
                    .PensionContributionTypeIDComboBox.ControlPermissions.ResetState()

                    .PensionTypeIDComboBox.ControlPermissions.ResetState()
                    .SignatureAuthorityFirstNameTextBox.ControlPermissions.ResetState()
                    .SignatureAuthorityNameTextBox.ControlPermissions.ResetState()
                    .SignatureAuthorityRefTextBox.ControlPermissions.ResetState()
                    .SignatureAuthorityRefTypeIDComboBox.ControlPermissions.ResetState()
                    .SignatureAuthorityRelationshipTextTextBox.ControlPermissions.ResetState()
                    .SIPCriteriaYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .SIPTypeIDComboBox.ControlPermissions.ResetState()
                    .TSJTypeIDComboBox.ControlPermissions.ResetState()
                    .UKCashISAYNAnswerIDComboBox.ControlPermissions.ResetState()
                    .UKContractBasedGroupPensionYNAnswerIDComboBox.ControlPermissions.ResetState()

                    .YearEndBalanceTextBox.ControlPermissions.ResetState()

                    ' The two account-type combo boxes are reset with the rest, because rules
                    ' below disable them too: the account type depends on ownership, and the
                    ' savings account type depends on country and account type.
                    .FBARAccountTypeIDComboBox.ControlPermissions.ResetState()
                    .TaxPreferredSavingsAccountTypeIDComboBox.ControlPermissions.ResetState()

                    ' Each rule is an independent If, not an ElseIf chain. Several rules aimed at
                    ' one control act as an OR, and their order does not matter because they all
                    ' write the same value. For example, the cash amount box is open only while
                    ' the year-end cash answer is Yes.
                    If _currentState.AccountHoldsYearEndCashYNAnswerID_IsNotYes Then
                        .AccountCashAmtTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The year-end cash combo box has five separate disabling conditions. For
                    ' example, if FBARAccountTypeID_IsNotTPSA is true, the box is disabled even
                    ' when every other condition is false. It stays enabled only when all five
                    ' conditions are false.
                    If _currentState.AccountIncludesSharesYNAnswerID_IsNotYes_IsNotISA Then
                        .AccountHoldsYearEndCashYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsNotTPSA Then
                        .AccountHoldsYearEndCashYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.TaxPreferredSavingsAccountTypeID_IsISA_UKCashISAYNAnswerID_IsNotNo Then
                        .AccountHoldsYearEndCashYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.TaxPreferredSavingsAccountTypeID_IsRESP Then
                        .AccountHoldsYearEndCashYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.TaxPreferredSavingsAccountTypeID_IsTPSA_IsNotAnnuityContract Then
                        .AccountHoldsYearEndCashYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' Signature-authority ownership closes a group of questions: shares, closed
                    ' this year, interest income, opened this year and year-end balance. The
                    ' signature authority name and reference fields are opened by the inverse
                    ' condition further down.
                    If _currentState.AccountOwnershipTypeID_IsSignatureAuthority Then
                        .AccountIncludesSharesYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The shares question is disabled under five conditions, covering account
                    ' types without shares and pension, SIP or TPSA accounts whose follow-up
                    ' answer is not No.
                    If _currentState.FBARAccountTypeID_HasNoShares Then
                        .AccountIncludesSharesYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsPension_SIPCriteriaYNAnswerID_IsNotNo Then
                        .AccountIncludesSharesYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsSIP_SIPCriteriaYNAnswerID_IsNotNo Then
                        .AccountIncludesSharesYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsTPSA_UKCashISAYNAnswerID_IsNotNo Then
                        .AccountIncludesSharesYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' When proforma data is present, the identifying details are locked: account
                    ' reference, bank name, country and the opened-this-year answer.
                    If _currentState.HasProformaData Then
                        .AccountRefTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasProformaData Then
                        .BankNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The Canadian RESP and TFSA questions each open only for their own savings
                    ' account type. Other savings account types keep them disabled.
                    If _currentState.TaxPreferredSavingsAccountTypeID_IsNotRESP Then
                        .CanadianRESPThresholdYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.TaxPreferredSavingsAccountTypeID_IsNotTFSA Then
                        .CanadianTFSATypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The close date depends on the closed-this-year answer, just as the open date
                    ' below depends on the opened-this-year answer. Each date is editable only
                    ' while its answer is Yes.
                    If _currentState.ClosedThisYearYNAnswerID_IsNotYes Then
                        .CloseDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.AccountOwnershipTypeID_IsSignatureAuthority Then
                        .ClosedThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' A pension account whose pension type is not defined contribution disables
                    ' the closed, interest, peak balance, opened and year-end balance fields. This
                    ' is the same condition repeated for each of those controls.
                    If _currentState.FBARAccountTypeID_IsPension_PensionTypeID_IsNotDefinedContribution Then
                        .ClosedThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' Until an account type is chosen, the date questions, interest, peak balance
                    ' and year-end balance stay disabled. This forms a cascade: ownership type
                    ' first (see the rule on the account type combo below), then account type,
                    ' then these fields.
                    If _currentState.HasNoFBARAccountTypeID Then
                        .ClosedThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasProformaData Then
                        .CountryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.AccountOwnershipTypeID_IsSignatureAuthority Then
                        .EarntInterestIncomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsNotBank Then
                        .EarntInterestIncomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsPension_PensionTypeID_IsNotDefinedContribution Then
                        .EarntInterestIncomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasNoFBARAccountTypeID Then
                        .EarntInterestIncomeYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The account type combo box itself is closed until an ownership type exists.
                    ' This is the first step of the cascade that keeps most later fields disabled
                    ' while HasNoFBARAccountTypeID is true.
                    If _currentState.HasNoAccountOwnershipTypeID Then
                        .FBARAccountTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsPension_PensionTypeID_IsNotDefinedContribution Then
                        .HighestPeakBalanceTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasNoFBARAccountTypeID Then
                        .HighestPeakBalanceTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' Both joint-holder text boxes open only for joint ownership with others.
                    If _currentState.AccountOwnershipTypeID_IsNotJointAccountWithOthers Then
                        .JointAccountHolderRelationshipTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.AccountOwnershipTypeID_IsNotJointAccountWithOthers Then
                        .JointAccountHolderTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsNotLifeInsurance Then
                        .LifeInsuranceTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.OpenedThisYearYNAnswerID_IsNotYes Then
                        .OpenDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.AccountOwnershipTypeID_IsSignatureAuthority Then
                        .OpenedThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsPension_PensionTypeID_IsNotDefinedContribution Then
                        .OpenedThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasNoFBARAccountTypeID Then
                        .OpenedThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.HasProformaData Then
                        .OpenedThisYearYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' The other-account questions form a chain. The medical question opens only
                    ' for the Other savings type, and the criteria question opens only when the
                    ' medical answer is Yes.
                    If _currentState.OtherAccountMedicalYNAnswerID_IsNotYes Then
                        .OtherAccountCriteriaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.TaxPreferredSavingsAccountTypeID_IsNotOther Then
                        .OtherAccountMedicalYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsNotOther Then
                        .OtherFBARAccountTypeNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The pension questions also chain. The pension type needs a pension account,
                    ' and the contribution type needs a defined-contribution pension type.
                    If _currentState.PensionTypeID_IsNotDefinedContribution Then
                        .PensionContributionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsNotPension Then
                        .PensionTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' All five signature-authority fields share the same single condition, so they
                    ' open and close together with the ownership type.
                    If _currentState.AccountOwnershipTypeID_IsNotSignatureAuthority Then
                        .SignatureAuthorityFirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.AccountOwnershipTypeID_IsNotSignatureAuthority Then
                        .SignatureAuthorityNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.AccountOwnershipTypeID_IsNotSignatureAuthority Then
                        .SignatureAuthorityRefTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.AccountOwnershipTypeID_IsNotSignatureAuthority Then
                        .SignatureAuthorityRefTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.AccountOwnershipTypeID_IsNotSignatureAuthority Then
                        .SignatureAuthorityRelationshipTextTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The SIP criteria question has four disabling conditions. They cover account
                    ' types without SIP criteria, some pension combinations of country and
                    ' contribution type, a pension whose contract-based group answer is not No,
                    ' and a Canadian SIP whose SIP type is not Other.
                    If _currentState.FBARAccountTypeID_HasNoSIPCriteria Then
                        .SIPCriteriaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsPension_CountryID_IsNotUK_IsNotMoreThanEmployer Then
                        .SIPCriteriaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsPension_UKContractBasedGroupPensionYNAnswerID_IsNotNo Then
                        .SIPCriteriaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsSIP_CountryID_IsCanada_SIPTypeID_IsNotOther Then
                        .SIPCriteriaYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The SIP type needs both Canada as the country and SIP as the account type.
                    ' Either failing condition alone disables it.
                    If _currentState.CountryID_IsNotCanada Then
                        .SIPTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsNotSIP Then
                        .SIPTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The savings account type combo box needs the country to be UK or Canada and
                    ' the account type to be TPSA. Failing either check disables it.
                    If _currentState.CountryID_IsNotUKOrCanada Then
                        .TaxPreferredSavingsAccountTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsNotTPSA Then
                        .TaxPreferredSavingsAccountTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The TSJ type is driven only by the spouse flag in the snapshot, not by any
                    ' account answer.
                    If _currentState.InclSpouse_IsNo Then
                        .TSJTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.TaxPreferredSavingsAccountTypeID_IsNotISA Then
                        .UKCashISAYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The UK contract-based group pension question needs both a UK country and a
                    ' contribution type of more than employer.
                    If _currentState.CountryID_IsNotUK Then
                        .UKContractBasedGroupPensionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.PensionContributionTypeID_IsNotMoreThanEmployer Then
                        .UKContractBasedGroupPensionYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' Year-end balance uses the same three-way condition as the interest and date
                    ' questions: signature authority, a non-defined-contribution pension, or no
                    ' account type yet.
                    If _currentState.AccountOwnershipTypeID_IsSignatureAuthority Then
                        .YearEndBalanceTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    If _currentState.FBARAccountTypeID_IsPension_PensionTypeID_IsNotDefinedContribution Then
                        .YearEndBalanceTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    ' The parentheses after HasNoFBARAccountTypeID make no difference in VB for a
                    ' parameterless member. This reads the same condition used in the earlier
                    ' rules.
                    If _currentState.HasNoFBARAccountTypeID() Then
                        .YearEndBalanceTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If


                    ' The apply phase runs only after every rule has been evaluated. Applying a
                    ' control earlier would push a half-computed result, because a later rule
                    ' could still disable it. If anything above throws, none of these apply calls
                    ' run.
                    .AccountCashAmtTextBox.ControlPermissions.ApplyPermissionType()
                    .AccountHoldsYearEndCashYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .AccountIncludesSharesYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .AccountRefTextBox.ControlPermissions.ApplyPermissionType()

                    .BankNameTextBox.ControlPermissions.ApplyPermissionType()
                    .CanadianRESPThresholdYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CanadianTFSATypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CloseDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .ClosedThisYearYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .CountryIDComboBox.ControlPermissions.ApplyPermissionType()
                    .EarntInterestIncomeYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .HighestPeakBalanceTextBox.ControlPermissions.ApplyPermissionType()
                    .JointAccountHolderRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
                    .JointAccountHolderTextTextBox.ControlPermissions.ApplyPermissionType()
                    .LifeInsuranceTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .OpenDateDatePicker.ControlPermissions.ApplyPermissionType()
                    .OpenedThisYearYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .OtherAccountCriteriaYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .OtherAccountMedicalYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .OtherFBARAccountTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                    .PensionContributionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .PensionTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .SignatureAuthorityFirstNameTextBox.ControlPermissions.ApplyPermissionType()
                    .SignatureAuthorityNameTextBox.ControlPermissions.ApplyPermissionType()
                    .SignatureAuthorityRefTextBox.ControlPermissions.ApplyPermissionType()
                    .SignatureAuthorityRefTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .SignatureAuthorityRelationshipTextTextBox.ControlPermissions.ApplyPermissionType()
                    .SIPCriteriaYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .SIPTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .TSJTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .UKCashISAYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .UKContractBasedGroupPensionYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .YearEndBalanceTextBox.ControlPermissions.ApplyPermissionType()

                    ' The two account-type combo boxes are applied after the other fields,
                    ' matching the position in which they were reset. Each has its own rules
                    ' above, so they need the apply call like any field.
                    .FBARAccountTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .TaxPreferredSavingsAccountTypeIDComboBox.ControlPermissions.ApplyPermissionType()

                    ' The buttons are applied last. With no state rules of their own, this only
                    ' pushes whatever the earlier reset left them with.
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

                End With


            Catch ex As Common.Structures.ScreenDataException
                ' VB tests Catch clauses in order, so the specific ScreenDataException must come
                ' before the general Exception clause. This branch passes along its parameter text
                ' and user-facing message as well.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other failure is passed on with only the exception itself.
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally runs after success as well as failure. It therefore reacts to the abort
                ' flag whatever set it, whether one of the catches above or something before this
                ' call.
                If _cfg.IsAbortAndClose Then
                    ' The critical-error handling receives the whole _cfg, which carries the abort
                    ' details recorded by SetAbortAndClose.
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region


    End Class
End Namespace
