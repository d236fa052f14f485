' Hands a broad set of data-layer cache lists to one clearing helper in a single pass. A Shared
' method with no parameters passes the CacheItemList of each named RENNONOR DataLayer type to
' Extensions.Clear, one call after another, and sets RENNONOR.IsRefreshMenuCount to True partway
' through. Control runs straight down the method with no branching, no return value and no error
' handling, so an exception from any call stops every later line from running. The targets cover
' addresses, clients, projects, engagement letters, change logs, timesheets and a long run of
' tax-return record types with their list, simple-list and code-gen variants. Nothing here reads a
' cache or decides which entries to keep, and this method touches only the types it names.
Namespace DAL.Silos.TaxReturn_IsConfirmNotification

''' <summary>
''' Holds no fields and no instance state. The class only groups the Shared method below, so callers
''' write CacheExpiry.ExpireSaveRelatedCache() without constructing anything and without any setup
''' call first.
''' </summary>
Public Class CacheExpiry
	''' <summary>
	''' Takes no key, so it cannot target one client, project or tax return: each whole
	''' CacheItemList is handed to Clear, whatever it holds. The calls follow alphabetical order of
	''' type name, and no call uses the result of another. Reordering them changes only which lists
	''' have already been passed to Clear if one call throws. Every reference is fully qualified, so
	''' no Imports statement is needed. A new line written the same way can go at its alphabetical
	''' slot.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		' Address and CalendarYear open the run. Every Clear line has the same shape: a DataLayer
		' type, then its CacheItemList member, passed as the only argument. What happens to a list
		' that is empty or Nothing is decided inside Extensions.Clear, not here.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheItemList)
		' Both export-log types come with a separate EmailNotificationList variant. Each variant
		' is reached through its own CacheItemList member, so naming the base type does not pass
		' the variant's list to Clear. That is why both the client and the tax-return export logs
		' appear twice.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList)
		' ChangeLog has three entries: the base type, _List and _ReportList. Each is cleared on
		' its own line, so removing one of these lines leaves that variant's list out of this pass
		' while the other two are still cleared.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList)
		' Client is followed by seven suffixed types, CCHExport through TeamMemberList. Because
		' the method takes no client key, each of these whole lists is passed to Clear, not just
		' the entries for the client involved in the current operation.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
		' The two ReadyToSendToCCH types sit far apart because of the alphabetical order: this one
		' here with Client, and TaxReturn_ReadyToSendToCCH much further down among the TaxReturn
		' types. A change to one does not carry over to the other.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList)
		' DBUser_WebEmailVerify stands alone between the Client and EngagementLetter groups only
		' because of the sort order. No other DBUser type is named in this method.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList)
		' EngagementLetter and its three variants, including IsTermsEmailRequired, are cleared as
		' a block. A new EngagementLetter variant would need its own line here to be passed to
		' Clear by this method.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList)
		' LegacyProject appears as a pair, the base type and its _List, kept separate from the
		' Project family that follows. Both are cleared on every call.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList)
		' Project starts the largest group outside the tax types. It covers the base type plus
		' at-risk, child, current-simple, fileholder, related and simple lists, and a block of KPI
		' and pipeline reporting lists, each passed to Clear in turn.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
		' The KPI performance lists come in detail and summary forms, split into a DIH set and a
		' DIR set, with extra breakdowns by project complexity or by team member. Each form has
		' its own CacheItemList member, so clearing a detail list here does not also clear its
		' summary. Both lines are needed.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList)
		' The two pipeline-performance lists, by team role and overall, are cleared next. They
		' close out the Project_ run before the ProjectEfficiency and ProjectQuality types.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
		' ProjectEfficiency has six entries: the base type, by-client, by-project, by-team-member,
		' the plain list and team-member performance. This family is separate from
		' Client_ProjectEfficienyList further up, and clearing one set does not cover the other.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
		' ProjectQuality is the only family split by a statement that is not a Clear call. The
		' base type and its by-assessor and by-team-member lists come first, then the count, then
		' the flag assignment, then the remaining quality lists.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
		' ProjectQuality_Count is the last list cleared before the menu-count flag is set on the
		' next line. If any Clear call from here on throws, the flag is already True even though
		' the lists below were never passed to Clear.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
		' This is the only assignment in the method. It sits in the alphabetical run right after
		' ProjectQuality_Count. If any Clear call above it throws, the method exits before this
		' line and IsRefreshMenuCount keeps its previous value. A repeat call simply assigns True
		' again. Moving the line changes only which clears must succeed before the flag is set.
		TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
		' The remaining ProjectQuality lists (list, report list and to-do list) run after the
		' flag. Each is cleared on its own line, so they still reach Clear on a normal run even
		' though they come after the assignment.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
		' From here the tax record types begin. Most families follow a pattern: a base type, often
		' a _CodeGen type, then _List and _SimpleList forms, sometimes split into US and NonUS.
		' TaxAdvanceChildTaxCredit has the base type plus list and simple list, with no _CodeGen.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList)
		' TaxAlimony shows the split-by-direction form. The base type and _CodeGen are followed by
		' paid and received lists, each with its own simple list, so six lines cover one record
		' type.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList)
		' Capital gains span four related families: TaxCapitalGain, TaxCapitalGainProperty,
		' TaxCapitalGainPropertyImprovement and TaxCapitalGainPropertyRentalPeriod. Only the first
		' two carry a _CodeGen type. Each family's lists are named separately, because clearing
		' TaxCapitalGain does not pass the property lists to Clear.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList)
		' TaxCharityContribution follows the standard four-line pattern of base, _CodeGen, _List
		' and _SimpleList. The return-level TaxReturn_USCharityContribution further down is a
		' different type and is cleared on its own line.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList)
		' TaxCompany has no _CodeGen entry, just the base type and its two list forms. It is a
		' different type from TaxReturn_NonUSCompany further down.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList)
		' Dependents take three families: TaxDependent, TaxDependentExpense and
		' TaxDependentProvider. Each has its own base, _CodeGen, _List and _SimpleList, giving
		' twelve consecutive lines.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList)
		' TaxDividend splits its lists by US and NonUS, each with a simple-list form. For this
		' family, leaving out either side would leave that side's cached lists untouched by this
		' method.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList)
		' TaxEmployer and TaxEmployment are separate families with the same four-line pattern, so
		' employer and employment caches are both cleared rather than one standing in for the
		' other.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList)
		' TaxEmploymentStockOption has no _CodeGen type here. Its lists split into NonUS and US,
		' each with a simple-list form, matching the dividend layout above.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList)
		' TaxExpense carries three pairs: FEIE, NonUS and US. Within each pair the
		' ExpenseSimpleList name sorts before the plain List name, so the simple list of each pair
		' is cleared first.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USList.CacheItemList)
		' TaxFBAR uses the standard base, _CodeGen, _List and _SimpleList set. It is separate from
		' TaxReturn_FBAR and TaxReturn_FBARAsset, which are cleared later among the TaxReturn
		' types.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList)
		' TaxGift lists split three ways (from a company, from a person, to a person), each with a
		' simple list. TaxGift_TSJTypeCodeGen closes the group and is distinct from the plain
		' _CodeGen entry. TSJType_Usage at the end of the method is yet another separate type.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList)
		' TaxHomeHistory and TaxHousehold both follow the four-line pattern and sit next to each
		' other by sort order. Their return-level counterparts, TaxReturn_HomeHistory and
		' TaxReturn_Household, are cleared separately below.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_SimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList)
		' TaxInterest mirrors TaxDividend: base and _CodeGen, then NonUS and US lists each with a
		' simple list. TaxIRAContribution follows with the standard four-line set.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList)
		' TaxPayment has the most varied variants: IRS, NonUS and US-state lists with simple
		' lists, plus several separate code-gen types for estimates, extensions, state prior-year
		' balance and state refund. There is no plain TaxPayment_CodeGen, so each code-gen form
		' must be named on its own line.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList)
		' TaxPFIC and TaxPFICSale each have base, list and simple list, with no _CodeGen type.
		' TaxReturn_PFIC and TaxReturn_PFICSale below are separate types.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList)
		' Property data spans three families: TaxProperty, with a grid list instead of a plain
		' list; TaxPropertyExpense, with full and plain lists but no simple list; and
		' TaxPropertyImprovement, with the standard four. The differing suffixes mean none of
		' these lines can be generated from a single pattern.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList)
		' TaxReturn and its underscore-suffixed types form the longest run in the method,
		' continuing through TaxReturn_WinScreenList. All are cleared on every call, with no check
		' of which return or which section was involved.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList)
		' The copy-from list, the correspondence address and the two data-submission report types
		' sit in this stretch. The report type and its Required counterpart are separate entries,
		' so each has to be named.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CopyFromList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList)
		' FATCAAsset, FBAR and FBARAsset are three separate return-level types, followed by the
		' FEIE and FEIEExpense pair. Each one is its own line, so none is implied by another.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList)
		' IRS-related return types (IPPIN, the two numbered consent types and the stimulus
		' payment) are each cleared individually. IRSConsent1 and IRSConsent2 are distinct members
		' and both need their own line.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList)
		' TaxReturn_IsConfirmNotification is the type that shares its name with this file's
		' namespace. It gets no special handling: it is cleared in its alphabetical place among
		' the other TaxReturn types, not first or last.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList)
		' NonUS return types run from capital gains on non-property through unemployment benefit.
		' Their US counterparts appear later under TaxReturn_US names, so each side has to be
		' maintained on its own.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList)
		' Between the NonUS and US runs sit the pending pro forma list, property and health-plan
		' types, the question-screen and question-set types, and several address, search and
		' state-filing types, all cleared alike.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList)
		' QuestionScreen and QuestionScreenCount are separate members. Clearing the screen list
		' does not cover its count, so both lines must stay together.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SubTitleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList)
		' The US return types run from capital gains on non-property through unemployment benefit,
		' matching the NonUS block above. A new type added on one side does not get cleared on the
		' other unless it has its own line.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList)
		' The last TaxReturn_ entries cover the valid question set, virtual currency, and the web
		' and win-screen lists. They finish the underscore-suffixed TaxReturn types before
		' TaxReturnFile.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList)
		' TaxReturnFile comes after every TaxReturn_ type because the underscore sorts before the
		' letter F in this order. It is a different type from the TaxReturn family above and is
		' cleared on its own.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturnFile.CacheItemList)
		' Self-employment takes three families: TaxSelfEmployment, TaxSelfEmploymentExpense and
		' TaxSelfEmploymentVehicle. Each splits into NonUS and US lists with simple lists. The
		' expense family uses an OtherCodeGen type where the other two use a plain _CodeGen.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList)
		' TaxStateFiling has the base type and two list forms. It is separate from
		' TaxReturn_StateFiling and TaxReturn_StateFilingIdentity, which are cleared among the
		' TaxReturn types above.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList)
		' TaxTrip has base, _CodeGen and _List but no simple list. TaxUnemploymentBenefit follows
		' with base, list and simple list.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList)
		' TaxYear_AddTaxReturnList and the Timesheet pair come after all Tax types by sort order.
		' The whole lists are passed, not entries for a single year or person.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList)
		' TopData_TaxReturn is a separate type from TaxReturn and from TaxReturn_List, so those
		' earlier clears do not include it.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList)
		' TSJType_Usage is the last call. Once it returns, every named list has been passed to
		' Clear and the flag has been set. A new DataLayer type belongs at its alphabetical slot,
		' which may be after this line.
		TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList)
	End Sub
End Class
End Namespace
