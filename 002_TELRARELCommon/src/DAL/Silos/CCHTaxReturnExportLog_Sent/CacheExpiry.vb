Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.CCHTaxReturnExportLog_Sent

  ''' <summary>
  ''' Cache expiry for the CCHTaxReturnExportLog_Sent silo. A cache that is not named in the method
  ''' below keeps whatever it held. A new data-layer list whose contents can change with an export
  ''' has to get its own line here, or it will not be refreshed.
  ''' </summary>
  Public Class CacheExpiry
    ''' <summary>
    ''' Clears 348 cache lists one after another and sets the menu-count flag once. Nothing is
    ''' reloaded here; each list is only emptied, and refilling is left to whoever reads it next. No
    ''' client, project or return key is taken, so every entry in each listed cache is dropped, not
    ''' just those of one return. Running it again repeats the same clears.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

      ' From here to WorkflowAction_SimpleList the lists run in alphabetical order, apart from the
      ' flag line. Keeping that order makes a missing or duplicated entry easier to spot.
      RENNONOR.DataLayer.Address.CacheItemList.Clear
      ' The alphabetical order used here ignores case and puts an underscore before any letter.
      ' CalendarYear therefore sits after Address and before CCHClientExportLog, because ca sorts
      ' before cc once case is ignored. A new list should be placed by the same comparison so the
      ' run can still be checked by eye.
      RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear
      ' Each of the two export logs has a base list and an _EmailNotificationList form. The base
      ' name comes first in each pair because a name sorts before any longer name it begins.
      RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear
      RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear
      RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear
      RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear
      ' Three ChangeLog forms are cleared together. Clearing only the base would leave _List and
      ' _ReportList holding what they held before this call.
      RENNONOR.DataLayer.ChangeLog.CacheItemList.Clear
      RENNONOR.DataLayer.ChangeLog_List.CacheItemList.Clear
      RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList.Clear
      ' Every Client list is cleared here, including the search, export and ready-to-send forms.
      ' Leaving one out would let it keep its earlier entries while the others are emptied.
      RENNONOR.DataLayer.Client.CacheItemList.Clear
      ' Client_CCHExport sorts before Client_List because c precedes l. A new Client_ form belongs
      ' wherever that letter-by-letter comparison puts it among these eight.
      RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear
      RENNONOR.DataLayer.Client_List.CacheItemList.Clear
      RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear
      RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear
      RENNONOR.DataLayer.Client_Search.CacheItemList.Clear
      RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear
      RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear
      ' Only these four DBUser lists sit in the alphabetical run. DBUser itself and its other
      ' lists are cleared in the separate run further down, so both places need checking when a
      ' DBUser list is added or removed.
      RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear
      ' By the ordering rule these four would fall among the second run's DBUser entries;
      ' DBUser_Internal, for example, would sit between DBUser_DALSecurity and
      ' DBUser_IsAllPasswordResetEmailPending. Across both runs DBUser has twelve lists, four here
      ' and eight there.
      RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear
      RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear
      ' The four EngagementLetter lists include _IsTermsEmailRequired, which sorts before _List
      ' because is precedes li.
      RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear
      RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear
      RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear
      RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear
      ' Only these three EventLog lists are named: _CCHClientExport, _CCHTaxReturnExport and
      ' _CCHTaxReturnImport. Any other EventLog list keeps its entries through this call.
      RENNONOR.DataLayer.EventLog_CCHClientExport.CacheItemList.Clear
      RENNONOR.DataLayer.EventLog_CCHTaxReturnExport.CacheItemList.Clear
      RENNONOR.DataLayer.EventLog_CCHTaxReturnImport.CacheItemList.Clear
      ' FileRef_OrphanList is the only FileRef list named. LegacyProject and its _List form follow
      ' it, filed under l, not alongside the Project family.
      RENNONOR.DataLayer.FileRef_OrphanList.CacheItemList.Clear
      RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear
      RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear
      ' Project has seventeen lists, from Project through Project_SimpleList. All of them come
      ' before ProjectEfficiency because the underscore sorts below the e of Efficiency once case
      ' is ignored.
      RENNONOR.DataLayer.Project.CacheItemList.Clear
      RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear
      ' The KPI performance lists form a DIH group of three and a DIR group of four.
      ' ByProjectComplexitySummaryList leads its group because b sorts before l and s.
      RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_List.CacheItemList.Clear
      RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear
      RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear
      ' ProjectEfficiency has six lists here. Client_ProjectEfficienyList, cleared earlier, is
      ' filed under Client, so a change to this family should check both places.
      RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear
      RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear
      RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear
      RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear
      RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear
      RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear
      ' ProjectQuality has eight lists in all. Five, through _Count, are emptied before the
      ' menu-count flag is set, and the last three only after it.
      RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear
      RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear
      RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear
      RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear
      ' ProjectQuality_Count is the last list emptied before the flag goes up, so this count cache
      ' is already empty when the flag is raised.
      RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear
      ' The menu-count flag is raised partway through the clears. By then 59 lists have been
      ' emptied and 289 remain. This method has no handler, so if a Clear above throws, the flag
      ' is never set. If a Clear below throws, the flag is set but the later lists still hold
      ' their old entries.
      RENNONOR.IsRefreshMenuCount = True
      ' If the flag moved below these three, a failure in any ProjectQuality clear would leave it
      ' unset. As placed, a failure in _List, _ReportList or _ToDoList still leaves it raised.
      RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear
      RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear
      RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear
      ' The Tax record lists follow. Most types appear in several forms, such as the base name,
      ' _CodeGen, _List, _SimpleList and US/NonUS splits. Each form is cleared by its own line, so
      ' a new form of an existing type needs its own line too.
      RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList.Clear
      ' TaxAdvanceChildTaxCredit has three forms and no _CodeGen. The Tax types do not share one
      ' set of suffixes, so each type's lines must be written for that type rather than copied
      ' from a neighbour.
      RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear
      ' TaxAlimony splits into Paid and Received, each with a list and a simple-list form.
      ' Together with the base and _CodeGen, that makes six lists.
      RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear
      ' TaxCapitalGain is followed by Property, PropertyImprovement and PropertyRentalPeriod,
      ' cleared as four, four, three and three lists. _CodeGen precedes Property because the
      ' underscore sorts below p.
      RENNONOR.DataLayer.TaxCapitalGain.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCompany.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCompany_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList.Clear
      ' TaxDependent, TaxDependentExpense and TaxDependentProvider each have the same four forms,
      ' so twelve lists clear the dependent records.
      RENNONOR.DataLayer.TaxDependent.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDependent_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear
      ' TaxDividend keeps NonUS and US lists apart, each with a list and a simple-list form. NonUS
      ' comes first because n precedes u, and both follow _CodeGen.
      RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear
      RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear
      RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear
      ' TaxEmploymentStockOption has no _CodeGen form, only the base and its NonUS and US pairs,
      ' so five lists in all.
      RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList.Clear
      RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear
      ' TaxExpense splits three ways, FEIE, NonUS and US. In each pair the ExpenseSimpleList form
      ' comes before the List form because e precedes l, giving seven lists in all.
      RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear
      RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear
      RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear
      ' TaxGift has nine lists: the base, _CodeGen, FromCorp, FromPerson and ToPerson pairs, and
      ' _TSJTypeCodeGen last. ToPerson sorts before TSJ once case is ignored.
      RENNONOR.DataLayer.TaxGift.CacheItemList.Clear
      RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxHomeHistory.CacheItemList.Clear
      RENNONOR.DataLayer.TaxHomeHistory_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxHomeHistory_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxHomeHistory_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear
      RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear
      RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear
      RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear
      ' TaxPayment takes eleven lists. These are list pairs for IRS, NonUS and USState, plus four
      ' separate CodeGen forms, and each must be named on its own.
      RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear
      ' The USState entries are not adjacent. USStateList comes first, then the PriorYearBalance
      ' and Refund CodeGen forms, then USStateSimpleList, because l, p, r and s follow in that
      ' order.
      RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear
      ' TaxPFIC and TaxPFICSale each have three forms and no _CodeGen. They follow TaxPayment
      ' because a sorts before f.
      RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear
      ' TaxProperty uses _GridList where most types use _List, and TaxPropertyExpense has both
      ' _FullList and _List. A search for _List names alone would therefore miss some of these
      ' forms.
      RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear
      RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear
      ' From here to TaxReturnFile every TaxReturn list is emptied, one line per list, including
      ' the ready-to-send, search and web list forms.
      RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear
      ' Counting the base, the TaxReturn run clears 104 lists, ending with TaxReturnFile.
      ' TaxReturnFile comes last because the underscore sorts before f.
      RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_CopyFromList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear
      ' IRSConsent1 and IRSConsent2 are separate lists, and clearing one does nothing to the
      ' other.
      RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear
      ' ISA sorts ahead of IsConfirmNotification and IsConsentEmailRequired only because case is
      ' ignored; isa is compared with isc.
      RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
      ' The question-set forms are spread out: _QuestionScreen, _QuestionScreenCount and
      ' _QuestionSet sit here, and _ValidQuestionSet comes much later among the V names. All four
      ' are found only by searching the run, not by position.
      RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
      ' This is the 263rd list cleared, while Client_ReadyToSendToCCH is the 14th. A failure
      ' between the two leaves this ready-to-send list with its old entries while the client form
      ' is already empty.
      RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_SubTitleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear
      ' _WebList and _WinScreenList close the TaxReturn_ names, with web sorting before win
      ' because e precedes i.
      RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear
      ' The TaxReturn names fall between TaxPropertyImprovement and TaxSelfEmployment, so the Tax
      ' families resume straight after this entry.
      RENNONOR.DataLayer.TaxReturnFile.CacheItemList.Clear
      ' The three SelfEmployment types take eighteen lists, six each, with NonUS and US pairs
      ' throughout. The expense type alone has _OtherCodeGen instead of _CodeGen, placed between
      ' its NonUS and US pairs.
      RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear
      ' State filing is cleared in two places: these three TaxStateFiling forms, and
      ' TaxReturn_StateFiling and _StateFilingIdentity in the TaxReturn run above.
      RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear
      RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear
      ' TaxTrip has a base, _CodeGen and _List but no _SimpleList. TaxUnemploymentBenefit, next,
      ' has a base, _List and _SimpleList but no _CodeGen.
      RENNONOR.DataLayer.TaxTrip.CacheItemList.Clear
      RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList.Clear
      RENNONOR.DataLayer.TaxTrip_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear
      RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear
      RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear
      ' The two TaxYear lists end the Tax names. TaxYear_CCHTaxReturnImport and
      ' EventLog_CCHTaxReturnImport are both cleared in this first run.
      RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear
      RENNONOR.DataLayer.TaxYear_CCHTaxReturnImport.CacheItemList.Clear
      ' Timesheet, TopData_TaxReturn and TSJType_Usage follow in that order because ti, to and ts
      ' sort that way.
      RENNONOR.DataLayer.Timesheet.CacheItemList.Clear
      RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear
      RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear
      RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear
      ' This entry ends the first run at 328 lists. The two runs below add twelve and eight, for
      ' the 348 total.
      RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList.Clear
      ' A second run starts here with user, permission and SQL-access lists, outside the
      ' alphabetical order above. DBUser, DBUser_List and DBUser_Options are cleared only in this
      ' run.
      RENNONOR.DataLayer.DBUser.CacheItemList.Clear
      ' This run is ordered alphabetically as well. DBUser_DALSecurity follows DBUser, and the
      ' three _Is...Pending lists sit together before _List, _Options and _SQLServerList.
      RENNONOR.DataLayer.DBUser_DALSecurity.CacheItemList.Clear
      RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
      RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear
      RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
      RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear
      RENNONOR.DataLayer.DBUser_Options.CacheItemList.Clear
      RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear
      ' Permissions, SQLAccess and the two SQLUser lists follow the DBUser entries. A failure in
      ' any DBUser clear above leaves all four untouched.
      RENNONOR.DataLayer.Permissions.CacheItemList.Clear
      RENNONOR.DataLayer.SQLAccess.CacheItemList.Clear
      RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear
      RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear
      ' Configuration, scheduler, error-log and website-action lists are cleared last. A failure
      ' on any earlier line leaves these untouched.
      RENNONOR.DataLayer.Config.CacheItemList.Clear
      RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear
      RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear
      RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear
      ' DBSchedule, DBScheduleJob and DBScheduler_List are three distinct lists. DBScheduleJob
      ' sorts before DBScheduler_List because j precedes r.
      RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear
      ' Both ErrorLog lists named here are SQL-timeout forms, cleared one after the other.
      RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear
      RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear
      ' This is the 348th and final list cleared. The method then returns no value and leaves the
      ' menu-count flag as it was set partway through.
      RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear

    End Sub
  End Class
End Namespace
