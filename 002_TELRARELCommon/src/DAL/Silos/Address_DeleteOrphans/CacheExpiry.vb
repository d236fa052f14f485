' Empties cached data for a fixed set of RENNONOR.DataLayer types through one Shared method,
' ExpireProcessRelatedCache, which calls Clear on the CacheItemList of 197 types. There is one
' statement per type, covering addresses, clients, export logs, tax records and tax-return
' sections, many with their list, simple-list and code-generation variants. The class keeps no
' state of its own and creates no instances; its only effect is on the lists reached through each
' type's name. The method takes no input, so every call clears the same set, and callers decide
' when to run it.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Address_DeleteOrphans

    ''' <summary>
    ''' Has no fields and no instance members, and its one method is Shared, so callers reach it as
    ''' CacheExpiry.ExpireProcessRelatedCache without creating an object.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Runs the Clear calls in sequence with no Try block. If one call throws, the exception
        ''' leaves this method at that point: every list after it in the sequence keeps its entries,
        ''' while the lists before it are already cleared. A caller that retries will therefore
        ''' repeat the earlier calls before reaching the rest.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            ' Statements are ordered by type name, with each base type followed by its
            ' underscore-suffixed variants. Keeping that order when adding a type makes it quick
            ' to check whether a variant is already covered. Any type missing from this sequence
            ' is untouched by the method.
            RENNONOR.DataLayer.Address.CacheItemList.Clear()
            ' The two export-log types for clients and tax returns each appear together with their
            ' _EmailNotificationList variant. Clearing only one of a pair would leave the other's
            ' list as it was.
            RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear()
            RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()
            RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear()
            RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()
            ' Client and its six underscore variants are each cleared separately. Calling Clear on
            ' the base type's list does not, in this code, reach the variants' lists, which is why
            ' every variant has its own statement.
            RENNONOR.DataLayer.Client.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear()
            ' These three single types have no sibling variants in this sequence, so each needs
            ' only one call.
            RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()
            RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
            RENNONOR.DataLayer.ExpenseType_ByTaxProperty.CacheItemList.Clear()
            ' LegacyProject is cleared with its _List variant, giving two statements for this
            ' family.
            RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear()
            RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear()
            ' The capital-gain property family comes as three groups: property, improvement and
            ' rental period. The property group has four statements (base, _CodeGen, _List,
            ' _SimpleList), and the improvement and rental-period groups have three each, giving
            ' ten calls in total.
            RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList.Clear()
            ' From here several families share the same four-part pattern: base type, _CodeGen,
            ' _List and _SimpleList. For example, TaxCharityContribution gives four consecutive
            ' calls, as do the dependent-provider, employer, employment, FBAR, household and
            ' IRA-contribution families below it.
            RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()
            ' TaxEmployer and TaxEmployment are separate families with separate lists; each gets
            ' its own four calls.
            RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()
            ' TaxPayment splits its variants by region (IRS, NonUS, USState) and adds four US
            ' code-generation variants. That gives eleven statements, base type included.
            RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
            ' The PFIC and PFIC-sale families each have three statements, base type plus _List and
            ' _SimpleList, with no _CodeGen variant here.
            RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear()
            ' TaxProperty uses _GridList where the other families use _List, alongside _CodeGen
            ' and _SimpleList. TaxPropertyExpense has both _FullList and _List but no _SimpleList
            ' in this sequence.
            RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()
            ' TaxPropertyImprovement follows the four-part pattern and is separate from
            ' TaxCapitalGainPropertyImprovement, which was cleared earlier.
            RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear()
            ' TaxReturn and its many section variants form the longest run, from the base type
            ' through TaxReturn_WinScreenList, which is 100 statements. Each section is its own
            ' type with its own list, so clearing the base type alone leaves every section's list
            ' as it was.
            RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
            ' FATCA asset, FBAR and FBAR asset sections of the return are distinct from the
            ' TaxFBAR family above. Both sets are cleared because they are separate types.
            RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear()
            ' The NonUS sections run in name order and have matching US sections further down;
            ' each side is listed separately because the types are separate.
            RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear()
            ' Question-screen, screen-count and question-set sections are cleared here, along with
            ' TaxReturn_ValidQuestionSet near the end of the run.
            RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            ' TaxReturn_ReadyToSendToCCH matches Client_ReadyToSendToCCH earlier; both are cleared
            ' because the two ready-to-send types are separate.
            RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
            ' The US sections of the return run from capital gains to unemployment benefit,
            ' mirroring many of the NonUS sections above.
            RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            ' TaxSelfEmployment has _CodeGen plus US and NonUS list and simple-list variants,
            ' giving six statements.
            RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
            ' The state-filing and unemployment-benefit families each have three statements. Their
            ' TaxReturn_StateFiling and TaxReturn_USUnemploymentBenefit sections were cleared
            ' earlier as separate types.
            RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()
            ' TopData_TaxReturn is the last statement; once it returns, all 197 lists have had
            ' Clear called on them, unless an earlier call threw.
            RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
