' Hands the CacheItemList of 250 DataLayer types under RENNONOR to Extensions.Clear, one Clear
' call per line, inside the single shared method ExpireProcessRelatedCache, and sets the shared
' RENNONOR.IsRefreshMenuCount flag to True partway through. The method takes no arguments, keeps
' no local state and looks at no return value, so every call is made on each run regardless of
' what earlier calls did. Nothing catches exceptions: the calls run strictly top to bottom, and a
' throw from any one of them skips the rest and reaches the caller. A DataLayer cache not named in
' the list is never passed to Clear by this method.
Option Explicit On
Option Infer On

'' Leave the above intact
Imports System.Data.SqlClient
Imports TELRAREL.Common.Models.DALBase
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.DBUser_TwoFactorAuthenticatorEmailSent
    ''' <summary>
    ''' this class houses any and all cache expirations to be used on an DELETE/INSERT/UPDATE of the associated entity DALs
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CacheExpiry
        ''' <summary>
        ''' have one for each entity that this entity and only this entities operations can impact
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub ExpireProcessRelatedCache()

            ' Lines from here to WorkflowAction_SimpleList form a first block of 231 calls. They
            ' are listed in name order, with each base type followed by its underscore variants:
            ' Client, then the Client_ entries, then ClientExtensionType. A new cache belongs at
            ' its name position here. The DBUser, permission, SQL user, schedule and website
            ' entries after this block are kept apart in a second list of 19 calls.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList)
            ' Each line reaches CacheItemList through the type name rather than an instance, so it
            ' is shared state. Whatever Clear does to it is seen by every user of that DataLayer
            ' type in the same application domain, not only by the code that triggered this
            ' expiry.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList)
            ' The tax return export log has the same two-cache pair as the client log above: a
            ' base cache and an _EmailNotificationList cache. The four lines keep the
            ' base-then-variant pattern used throughout the block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList)
            ' No lock is taken around the sequence. Two callers running the method at once each
            ' make all 250 calls, and their calls can interleave; any guarding of an individual
            ' CacheItemList lies inside Clear.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList)
            ' ChangeLog is passed together with its _List and _ReportList shapes. Only the shapes
            ' written out here are handed to Clear, so a new shape of an existing base type needs
            ' its own line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog.CacheItemList)
            ' Clear is called in plain shared-method form. A CacheItemList that is Nothing is
            ' therefore handed to Clear with no check at this call site, and what happens then
            ' depends on Clear.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList)
            ' The Client family spans eight calls, from the base Client cache to
            ' Client_TeamMemberList. Each line names its DataLayer type at compile time, so a
            ' removed or renamed type stops the build here instead of quietly dropping the call.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList)
            ' Calling the method a second time repeats every call. Nothing here records that a
            ' cache was already passed, so each run does the same 250 calls whether or not
            ' anything changed since the last one.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList)
            ' Any value Clear might return is discarded. The method has no way to report which
            ' caches it reached, so a caller learns of trouble only through an exception.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList)
            ' ClientExtensionType comes after the Client_ entries because the block puts every
            ' underscore variant of a base name before the next, longer base name. ClientPrice and
            ' its _List and _PrevYear variants follow on the same rule.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientExtensionType.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientExtensionType_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList)
            ' CurrencySeries, like ExchangeRate, ExchangeRateDate and ExchangeRateSource further
            ' down, has a single line. No list or simple-list variant of these types is passed
            ' anywhere in this method.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CurrencySeries.CacheItemList)
            ' These six DBUser_ caches sit in the first block, while eleven more DBUser-named
            ' caches, starting with the base DBUser, sit in the second block. Any change to which
            ' DBUser caches are expired here needs both places checked.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Internal.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_TeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_TeamRole.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList)
            ' EngagementLetter contributes four calls, including the _List and _SimpleList shapes.
            ' Its _IsTermsEmailRequired line is the only one in the first block with a trailing
            ' note, the same note carried by three lines in the second block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList) '' does not matter which is used and consumed by Entitlement
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList)
            ' The three EventLog_ caches are named for CCH client export, tax return export and
            ' tax return import. They sit apart from the CCH export log caches at the top because
            ' the block keeps strict name order rather than grouping by subject.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EventLog_CCHClientExport.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EventLog_CCHTaxReturnExport.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EventLog_CCHTaxReturnImport.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRate.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateDate.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateSource.CacheItemList)
            ' FileRef, HelpText_All and the two LegacyProject caches are single types between the
            ' exchange-rate and Project families. There is no base HelpText line, so HelpText_All
            ' is the only HelpText cache passed.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.FileRef.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.HelpText_All.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
            ' Seven KPI performance caches follow, split between DIH and DIR names and between
            ' detail, summary, by-complexity and by-team-member shapes. Each shape is its own
            ' DataLayer type with its own CacheItemList, so each needs its own line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
            ' Project_List is the 55th call counted from the top of the method. If it throws, the
            ' 54 calls above it have already run, and IsRefreshMenuCount has not been set because
            ' that assignment comes later. The remaining 195 calls are skipped, and the exception
            ' reaches whoever called ExpireProcessRelatedCache.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList)
            ' The two pipeline-performance caches, Project_RelatedList and Project_SimpleList
            ' complete the 17 Project_ entries before ProjectAction starts a new base name.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
            ' ProjectAction, ProjectEfficiency and ProjectQuality each start a new base name after
            ' the Project_ variants. ProjectEfficiency contributes six calls, from the base type
            ' to _TeamMemberPerformanceList.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
            ' ProjectQuality contributes eight calls in all: five above the IsRefreshMenuCount
            ' assignment and three below it. The assignment therefore falls inside this family
            ' rather than at either end of the method.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
            ' ProjectQuality_Count is the 72nd call. The flag assignment directly after it runs
            ' only once all 72 calls so far have returned normally.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
            ' This is the only line that writes a value instead of passing a cache to Clear, and
            ' nothing in this method reads the flag back or sets it to False. It sits after call
            ' 72 and before call 73. A throw in calls 1 to 72 therefore leaves it unset, while a
            ' throw in calls 73 to 250 leaves it set with the remaining caches not yet passed to
            ' Clear.
            TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            ' The last three ProjectQuality variants continue the name order after the flag.
            ' Moving the assignment among these lines changes which failures leave the flag set,
            ' but the set of caches passed stays the same.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
            ' From here, several Tax master types follow one pattern: the base type, a _CodeGen
            ' variant, then _List and _SimpleList. TaxCapitalGainProperty, TaxDependent,
            ' TaxEmployer, TaxHousehold and TaxIRAContribution each contribute exactly four calls
            ' in this shape, and TaxProperty uses _GridList in place of _List. A new type built
            ' the same way would need a line for each of its variants.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList)
            ' TaxPayment has no plain _List line. Its eleven calls are the base type first, then
            ' IRS, NonUS and USState list/simple-list pairs, and four _CodeGen variants:
            ' USEstimate, USExtension, USStatePriorYearBalance and USStateRefund.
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
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList)
            ' TaxPropertyExpense_FullList follows the TaxProperty variants by name order, and it
            ' is the only _FullList shape in the method.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList)
            ' TaxReturn and its underscore variants take 97 consecutive calls through
            ' TaxReturn_WebList, nearly two fifths of the 250. TaxReturn itself is the 112th call.
            ' If it throws, 111 calls and the flag assignment have already run, and the 138 calls
            ' below are skipped.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList)
            ' Within the TaxReturn run the order is by name only, so related subjects can sit far
            ' apart. For example, TaxReturn_CapitalGainProperty is here, while
            ' TaxReturn_NonUSCapitalGainNonProperty and TaxReturn_USCapitalGainNonProperty are
            ' much lower, so search the whole run when changing one topic.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList)
            ' TaxReturn_FATCAAsset, _FBAR, _FBARAsset, _FEIE and _FEIEExpense are five separate
            ' DataLayer types. A base name and its Asset or Expense companion are each passed on
            ' their own line, and dropping one line drops only that cache.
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
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList)
            ' The two IRS consent caches are separate numbered types, _IRSConsent1 and
            ' _IRSConsent2. Both are passed, and a third would need its own line, since nothing
            ' here matches names by pattern.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList)
            ' The NonUS entries from here through _NonUSUnemploymentBenefit and the US entries
            ' from _USCapitalGainNonProperty down share many subjects. These include capital gain
            ' non-property, dividend, employment income, stock option, interest, partnership,
            ' self-employment with its expense and vehicle caches, tax paid and unemployment
            ' benefit, and each run also has subjects the other lacks. When adding a subject to
            ' one run, check whether the other run needs a matching line.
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
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
            ' TaxReturn_ReadyToSendToCCH matches by name Client_ReadyToSendToCCH near the top.
            ' Both are passed, each from its own family position.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList)
            ' TaxReturn_Search and TaxReturn_Simple, like Client_Search and DBUser_Search earlier,
            ' have their own CacheItemList. They are passed independently of the base TaxReturn
            ' line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList)
            ' TaxReturn_Start, _StateFiling and _StateFilingIdentity are distinct from the
            ' TaxStateFiling family further down. The return-level and master-level state filing
            ' caches are both passed, in different places.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList)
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
            ' TaxReturn_VirtualCurrency and TaxReturn_WebList end the TaxReturn run. TaxReturnFile
            ' follows as a separate base name because underscore variants come before longer base
            ' names in this ordering.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturnFile.CacheItemList)
            ' TaxSelfEmployment has US and NonUS list pairs rather than a single _List, six calls
            ' in all with the base and _CodeGen. TaxStateFiling and TaxUnemploymentBenefit, which
            ' follow, contribute three calls each: base, _List and _SimpleList.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList)
            ' TeamLeave, TeamLeave_List and TeamLeaveAllowance are passed together, and
            ' TemplateFile falls between them and the Timesheet caches by name order.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TeamLeave.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TeamLeave_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TeamLeaveAllowance.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TemplateFile.CacheItemList)
            ' Timesheet and TimesheetKPI give four calls: the base Timesheet plus three list
            ' shapes. There is no base TimesheetKPI line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TimesheetKPI_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TimesheetKPI_SummaryList.CacheItemList)
            ' TopData_TaxReturn is ordered by its TopData prefix, so it is not inside the
            ' TaxReturn run above. A search for every TaxReturn-named cache has to reach this line
            ' and TaxReturnFile as well.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList)
            ' WorkflowAction_SimpleList is the 231st call and the last one of the first block;
            ' every line below belongs to the second block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList)
            ' The second block starts with the base DBUser cache as call 232. DBUser_DALSecurity
            ' and the three pending-email caches follow, all ahead of the list, options and SQL
            ' server list shapes.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList) '' does not matter which is used and consumed by Entitlement
            ' This cache's name ends in TwoFactorAuthenticatorEmailPending, close to this
            ' namespace's DBUser_TwoFactorAuthenticatorEmailSent. It sits with its two sibling
            ' pending caches rather than on its own.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList) '' does not matter which is used and consumed by Entitlement
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList) '' does not matter which is used and consumed by Entitlement
            ' DBUser_List, DBUser_Options and DBUser_SQLServerList finish the DBUser_ variants.
            ' DBUserPermission and DBUserRoleSecurity then start new base names in the same
            ' base-then-variant order used in the first block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Options.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUserPermission.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList)
            ' Permissions, Permissions_Web and RowSecurity are passed by the same method as the
            ' user caches above, so every run hands them to Clear too. There is no separate entry
            ' point for expiring only part of the list.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Permissions_Web.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.CacheItemList)
            ' SQLAccess and the two SQLUser_ caches, _Invalid and _Missing, come next. SQLUser has
            ' no base line here, so only those two shapes are passed.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLAccess.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList)
            ' DBScheduleJob and WebsiteAction break the name order of the second block by being
            ' placed at its end. DBScheduleJob is the 249th call.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList)
            ' WebsiteAction is the 250th and final call, so it runs only if all 249 before it
            ' return normally. The method ends directly after it.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList)

        End Sub
    End Class

End Namespace
