' The lookup models that the lookup and list silos name as their type argument
' (DALBaseStaticList(Of Common.LookupModels.X)), and the data-access classes that the factory
' silos name beside them (DALBaseFactoryGet(Of LookupModels.X_DAO, Common.LookupModels.X)).
' Nothing reads their members, so each is an empty class. They have a namespace of their own,
' so that no name of the TELRAREL.Common namespaces hides a silo or a framework type of the same
' name (PermissionType, Project_List.Fields...).
Namespace LookupModels
    Public Class GiftCorpType
    End Class
    Public Class HSACoverageType
    End Class
    Public Class IdentityType
    End Class
    Public Class ImprovementType
    End Class
    Public Class IncomeType
    End Class
    Public Class IRAType
    End Class
    Public Class ISAType
    End Class
    Public Class JobTitle
    End Class
    Public Class LegacyProject
    End Class
    Public Class LifeInsuranceType
    End Class
    Public Class Login
    End Class
    Public Class MaritalStatus
    End Class
    Public Class MonthOfYear
    End Class
    Public Class NationalityType
    End Class
    Public Class Office_SimpleList
    End Class
    Public Class Office
    End Class
    Public Class PaymentBasisType
    End Class
    Public Class PensionType
    End Class
    Public Class Permissions
    End Class
    Public Class PermissionType
    End Class
    Public Class Project_AssignedToUID
    End Class
    Public Class Project_Copy
    End Class
    Public Class Project_CurrentSimpleList
    End Class
    Public Class HelpText_All
    End Class
    Public Class HelpText
    End Class
    Public Class HourOfDay
    End Class
    Public Class JobTitleGroup
    End Class
    Public Class KPIReportStatus
    End Class
    Public Class KPIStatus
    End Class
    Public Class LastTaxFileYearType
    End Class
    Public Class LegacyProject_List
    End Class
    Public Class LegacyProjectStatus
    End Class
    Public Class LivedWith
    End Class
    Public Class LocalDateTime
    End Class
    Public Class LoginSession_Overnight
    End Class
    Public Class LoginSession
    End Class
    Public Class Office_List
    End Class
    Public Class Overnight
    End Class
    Public Class ParentUserGroup
    End Class
    Public Class PensionContributionType
    End Class
    Public Class Permissions_Web
    End Class
    Public Class Project_AtRiskList
    End Class
    Public Class Project_CalcTotals
    End Class
    Public Class Project_DIHKPIPerformanceByProjectComplexitySummaryList
    End Class
    Public Class Project_DIHKPIPerformanceList
    End Class
    Public Class Project_DIHKPIPerformanceSummaryList
    End Class
    Public Class Project_DIRKPIPerformanceByTeamMemberList
    End Class
    Public Class Project_DIRKPIPerformanceByTeamMemberSummaryList
    End Class
    Public Class Project_DIRKPIPerformanceList
    End Class
    Public Class Project_DIRKPIPerformanceSummaryList
    End Class
    Public Class Project_FileholderList
    End Class
    Public Class Project_HasWorkFlowTypeChangedCount
    End Class
    Public Class Project_List
    End Class
    Public Class Project_PipelinePerformanceByTeamRoleList
    End Class
    Public Class Project_PipelinePerformanceByTeamRoleSummaryList
    End Class
    Public Class Project_PipelinePerformanceList
    End Class
    Public Class Project_PipelinePerformanceSummaryList
    End Class
    Public Class LegacyProject_DAO
    End Class
    Public Class Login_DAO
    End Class
    Public Class ParentUserGroup_DAO
    End Class
    Public Class Project_Copy_DAO
    End Class
End Namespace

''' <summary>
''' DAL.Constants.SecurityGroup under the name some screens write (SECURITYGROUPS.TDOSUBMISSIONS).
''' </summary>
Public Module SECURITYGROUPS
    Public Const TDOSUBMISSIONS As String = DAL.Constants.SecurityGroup.TDO_SUBMISSIONS
End Module
