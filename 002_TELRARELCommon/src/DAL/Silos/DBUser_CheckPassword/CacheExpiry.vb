' Empties a fixed set of shared in-memory caches in one pass. The single shared method hands the
' CacheItemList of each named DataLayer type to TELRAREL.Common.DAL.Helpers.Extensions.Clear, one
' type at a time. Partway through, it also sets RENNONOR.IsRefreshMenuCount to True. The calls run
' strictly in the written order, and nothing catches errors, so the first call that throws ends
' the method and every list after it keeps its old entries. A DataLayer type whose CacheItemList
' is not named here is never touched by this method, however closely its name matches a listed
' one.
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.DBUser_CheckPassword
    ''' <summary>
    ''' Expiry point for every in-memory list that a process step can make out of date. The class
    ''' keeps no state of its own; it only clears the shared CacheItemList of each DataLayer type
    ''' named below and raises RENNONOR.IsRefreshMenuCount.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Takes no arguments and returns nothing, so a caller cannot ask for just part of the
        ''' cache to be cleared; code that needs a narrower reset must call Extensions.Clear on the
        ''' specific CacheItemList itself. This method takes no lock of its own, so between two
        ''' calls a reader on another thread may find some lists already cleared and others still
        ''' holding entries, until the last line has run.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            'PJ-723
            'PJ-938

            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.CCHClientExportLog.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.CCHTaxReturnExportLog.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList)

            ' The change log, its list view and its report view each expose their own
            ' CacheItemList, so all three calls are needed. A view whose line is dropped keeps
            ' whatever it held before this method ran, while the base list beside it is cleared.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ChangeLog.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ChangeLog_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ChangeLog_ReportList.CacheItemList)

            ' Client block: the base type, then its export, list, search, reminder and team-member
            ' variants, then the extension-type and price types. Within a block, entries are kept
            ' in name order, which makes it quick to check whether a new DataLayer type is already
            ' covered before adding a second line for it.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Client.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Client_CCHExport.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Client_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Client_ProjectEfficienyList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Client_ReadyToSendToCCH.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Client_Search.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Client_TaxReturnReminderList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Client_TeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ClientExtensionType.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ClientExtensionType_ByProjectID.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ClientExtensionType_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ClientPrice.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ClientPrice_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ClientPrice_PrevYear.CacheItemList)

            ' CurrencySeries stands alone here, while the exchange-rate types are cleared in their
            ' own block further down. Anyone looking for every currency-related list has to check
            ' both places.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.CurrencySeries.CacheItemList)

            ' This is the first of two DBUser blocks. The second block, which starts with DBUser
            ' itself and holds the permission and security types, comes near the end of the
            ' method. Before adding or removing a DBUser_ type, search both blocks so it ends up
            ' listed exactly once.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_Internal.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_Search.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_TeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_TeamRole.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_WebEmailVerify.CacheItemList)

            ' EngagementLetter_IsTermsEmailRequired holds the result of a yes-or-no style query
            ' rather than a row list. It is still cleared by the same call pattern, so here a
            ' single cached answer is treated no differently from a full list.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.EngagementLetter.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.EngagementLetter_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.EngagementLetter_SimpleList.CacheItemList)

            ' Only these three EventLog variants are cleared by this method. Any other EventLog
            ' type's CacheItemList keeps its entries across a call, because it is not named here.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.EventLog_CCHClientExport.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.EventLog_CCHTaxReturnExport.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.EventLog_CCHTaxReturnImport.CacheItemList)

            ' The exchange rate, its date list and its source list are cleared together; each is
            ' its own DataLayer type with its own list.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ExchangeRate.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ExchangeRateDate.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ExchangeRateSource.CacheItemList)
            'PJ-390-Transaction level attachment on extended tables
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.FileRef.CacheItemList)
            ' HelpText_All follows FileRef with no blank line between them. It is cleared on every
            ' call just like the entity data around it, so any help text cached in the process is
            ' dropped as well.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.HelpText_All.CacheItemList)

            ' LegacyProject and its list are separate types, so each needs its own call.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.LegacyProject.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.LegacyProject_List.CacheItemList)

            ' The Project block clears the base type and a long run of summary and performance
            ' list types. Each summary type has its own CacheItemList, so a summary whose line is
            ' removed stays as it was even though Project and Project_List themselves are cleared.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_AtRiskList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_ChildList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_CurrentSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_FileholderList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_List.CacheItemList)

            ' The blank line above only splits the block visually. Project_List and the
            ' pipeline-performance list are cleared one straight after the other, with nothing run
            ' in between.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_PipelinePerformanceList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_RelatedList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Project_SimpleList.CacheItemList)

            ' ProjectAction and its list are cleared as a pair.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectAction.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectAction_List.CacheItemList)

            ' ProjectEfficiency is cleared together with its by-client, by-project,
            ' by-team-member, list and team-member-performance variants. Each one is a separate
            ' type reached by its own call.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectEfficiency.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectEfficiency_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)

            ' ProjectQuality lists are cleared in name order, with the flag assignment placed
            ' between the Count list and the List list.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectQuality.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectQuality_Count.CacheItemList)
            ' Where this line sits decides what a failure leaves behind. If any Clear call above
            ' it throws, IsRefreshMenuCount keeps its previous value. If a call below it throws,
            ' the flag is already True while the remaining lists stay uncleared. For example, an
            ' exception from the CurrencySeries call leaves the flag unchanged, whereas one from
            ' the WebsiteAction call leaves it True. Moving this line changes which failures leave
            ' the flag set.
            TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectQuality_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectQuality_ReportList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ProjectQuality_ToDoList.CacheItemList)

            ' From here on, several Tax entities follow one pattern: the base type, then _CodeGen,
            ' _List and _SimpleList, in that order. A new entity built the same way needs all four
            ' calls, or its missing variant keeps stale entries.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxCapitalGainProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxCapitalGainProperty_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList)

            ' TaxDependent follows the same four-call pattern as the block above.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxDependent.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxDependent_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxDependent_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxDependent_SimpleList.CacheItemList)

            ' TaxEmployer follows the same four-call pattern.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxEmployer.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxEmployer_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxEmployer_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxEmployer_SimpleList.CacheItemList)

            ' TaxHousehold follows the same four-call pattern.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxHousehold.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxHousehold_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxHousehold_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxHousehold_SimpleList.CacheItemList)

            ' TaxIRAContribution follows the same four-call pattern.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxIRAContribution.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxIRAContribution_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxIRAContribution_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxIRAContribution_SimpleList.CacheItemList)

            ' TaxPayment does not use the four-call pattern. Its list types come in IRS and NonUS
            ' pairs, a full list and a simple list each, with no _CodeGen variant in this block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxPayment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxPayment_IRSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxPayment_IRSSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxPayment_NonUSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxPayment_NonUSSimpleList.CacheItemList)

            ' The US-specific TaxPayment types mix several CodeGen variants with a state list and
            ' a state simple list. They are kept apart from the block above only by a blank line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxPayment_USStateList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxPayment_USStateSimpleList.CacheItemList)

            ' TaxProperty uses _GridList where the other Tax entities use _List, so a search for
            ' "TaxProperty_List" finds nothing here.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxProperty_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxProperty_GridList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxProperty_SimpleList.CacheItemList)

            ' TaxPropertyExpense_FullList is the only TaxPropertyExpense type cleared by this
            ' method.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxPropertyExpense_FullList.CacheItemList)

            ' The TaxReturn block clears one list per TaxReturn_ type, kept in name order. Names
            ' that also appear elsewhere, such as TaxReturn_Client next to Client, or
            ' TaxReturn_StateFiling next to TaxStateFiling, belong to separate types, and each is
            ' cleared only by its own line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_AlimonyPaid.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_AlimonyReceived.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_BankAccount.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_BFR.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_CapitalGainProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_Client.CacheItemList)
            'PJ-643
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList)
            ' The two data-submission types are separate, so clearing the report does not cover
            ' the Required variant.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_DateLeftUS.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_Dependent.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_DependentExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_EducationExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_Expenses.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_FATCAAsset.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_FBAR.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_FBARAsset.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_FEIE.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_FEIEExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_Gift.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_Health.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_HomeHistory.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_Household.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_HSAContribution.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_HSADistribution.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_IPPIN.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_IRAAccount.CacheItemList)
            ' IRSConsent1 and IRSConsent2 are distinct types, each with its own CacheItemList, so
            ' both lines are needed.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_IRSConsent1.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_IRSConsent2.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_ISA.CacheItemList)
            ' The Is... and LastTaxFileYear entries hold query results rather than section rows.
            ' They are cleared in line with the section types, in name order.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_IsConfirmNotification.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_LastTaxFileYear.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_LifeInsurance.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_MaritalStatus.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_Nationality.CacheItemList)
            ' The NonUS section types run from here. Many have US counterparts further down, such
            ' as NonUSDividend and USDividend. Adding a NonUS type does not cover its US pair, or
            ' the other way round.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSCompany.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSDividend.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSEmployment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSFund.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSInterest.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSPartnership.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSTrust.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_OtherInfo.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_PFIC.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_PFICSale.CacheItemList)
            ' ProformaPendingList, QuestionScreenCount and ReadyToSendToCCH hold list and count
            ' results. They are kept among the section types purely by name order.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_ProformaPendingList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_PropertyExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_PropertyImprovement.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_PropertyIncome.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_ResidentialAddress.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_Search.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_Simple.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_SIPP.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_Start.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_StateFiling.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_StateFilingIdentity.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_TermsConsent.CacheItemList)
            ' The US section types mirror the NonUS run above, but each is its own DataLayer type,
            ' so each needs its own call.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USCharityContribution.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USDividend.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USEmploymentIncome.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USGovtPayment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USInterest.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USPartnership.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USRetirement.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USSelfEmployment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USStudentLoan.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USTaxPaid.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USTravel.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_VirtualCurrency.CacheItemList)
            ' TaxReturn_WebList is the last TaxReturn_ type cleared.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturn_WebList.CacheItemList)

            ' TaxReturnFile sorts after every TaxReturn_ name because it has no underscore, which
            ' is why it stands alone outside the TaxReturn block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxReturnFile.CacheItemList)

            ' TaxSelfEmployment splits its lists into NonUS and US pairs, each with a full list
            ' and a simple list, plus a base type and a _CodeGen variant.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxSelfEmployment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxSelfEmployment_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxSelfEmployment_NonUSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxSelfEmployment_USList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList)

            ' TaxStateFiling is a different type from TaxReturn_StateFiling above, so clearing one
            ' has no effect on the other's list.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxStateFiling.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxStateFiling_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxStateFiling_SimpleList.CacheItemList)

            ' TaxUnemploymentBenefit has its base, list and simple-list types cleared. The
            ' TaxReturn_ benefit types above are cleared separately.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxUnemploymentBenefit.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxUnemploymentBenefit_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList)

            ' TeamLeave, its list and TeamLeaveAllowance are cleared together as three separate
            ' types.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TeamLeave.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TeamLeave_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TeamLeaveAllowance.CacheItemList)

            ' TemplateFile is cleared on every call along with the entity data.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TemplateFile.CacheItemList)

            ' Timesheet, its list and both TimesheetKPI lists are cleared together. The KPI
            ' summary list is its own type, so it needs its own line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Timesheet.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Timesheet_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TimesheetKPI_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TimesheetKPI_SummaryList.CacheItemList)

            ' TopData_TaxReturn is kept apart from the TaxReturn block by name order and needs its
            ' own call.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.TopData_TaxReturn.CacheItemList)

            ' WorkflowAction_SimpleList is the only WorkflowAction type cleared by this method.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.WorkflowAction_SimpleList.CacheItemList)

            ' This is the second DBUser block. It sits outside the name order, after
            ' WorkflowAction, and holds the user, permission, row-security and SQL access types. A
            ' type missing from both this block and the DBUser block near the top keeps its cached
            ' entries after this method runs.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_DALSecurity.CacheItemList)
            ' The pending-email checks are separate DBUser types, one for each kind of email, so
            ' each is cleared by its own line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_IsVerifyEmailPending.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_Options.CacheItemList)
            ' The SQL user and access lists are cleared here alongside the permission lists, not
            ' in a block of their own.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUser_SQLServerList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUserPermission.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUserRoleSecurity.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBUserRoleSecurity_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Permissions.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.Permissions_Web.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.RowSecurity.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.SQLAccess.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.SQLUser_Invalid.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.SQLUser_Missing.CacheItemList)

            ' DBScheduleJob is cleared after the user and security types, outside the name order
            ' of the first part of the method.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.DBScheduleJob.CacheItemList)

            ' ErrorLog and its two SQL-timeout variants are separate types, so each is cleared by
            ' its own call.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ErrorLog.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.ErrorLog_SQLTimeoutList.CacheItemList)

            ' This is the final call. Once it returns, the method ends with nothing further to do.
            ' Only then have every listed cache and the flag set earlier all been through a
            ' complete pass.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(DataLayer.WebsiteAction.CacheItemList)

        End Sub

    End Class
End Namespace
