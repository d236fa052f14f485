' Keys for a details screen with four grid tabs in two pairs: a summary grid and a detail grid for
' pipeline performance, and the same pair split by team role. Each grid has its export button,
' each summary grid has a view button and each detail grid has an edit-project button. One further
' export button is for a chart that has no grid or tab key here.
Namespace Project_PipelinePerformance.Details
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    ''' <summary>
    ''' Tab values equal their grids' values with the trailing Grid removed.
    ''' </summary>
    Public Const TAB_PROJECT_PIPELINEPERFORMANCESUMMARY As String = "Project_PipelinePerformanceSummary"
    Public Const TAB_PROJECT_PIPELINEPERFORMANCE As String = "Project_PipelinePerformance"


    '2020-07-15
    Public Const TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLESUMMARY As String = "Project_PipelinePerformanceByTeamRoleSummary"
    Public Const TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE As String = "Project_PipelinePerformanceByTeamRole"
    '2020-07-15


    Public Const PROJECT_PIPELINEPERFORMANCESUMMARYGRID As String = "Project_PipelinePerformanceSummaryGrid"
    Public Const PROJECT_PIPELINEPERFORMANCEGRID As String = "Project_PipelinePerformanceGrid"

    '2020-07-15
    Public Const PROJECT_PIPELINEPERFORMANCEBYTEAMROLESUMMARYGRID As String = "Project_PipelinePerformanceByTeamRoleSummaryGrid"
    Public Const PROJECT_PIPELINEPERFORMANCEBYTEAMROLEGRID As String = "Project_PipelinePerformanceByTeamRoleGrid"
    '2020-07-15

    Public Const EXPORTPROJECT_PIPELINEPERFORMANCECHARTBUTTON As String = "EXPORTPROJECT_PIPELINEPERFORMANCECHARTBUTTON"
    ''' <summary>
    ''' Export names are EXPORT, then the upper-cased tab value, then BUTTON. The chart export above
    ''' is the only one not built that way.
    ''' </summary>
    Public Const EXPORTPROJECT_PIPELINEPERFORMANCESUMMARYBUTTON As String = "EXPORTPROJECT_PIPELINEPERFORMANCESUMMARYBUTTON"
    Public Const EXPORTPROJECT_PIPELINEPERFORMANCEBUTTON As String = "EXPORTPROJECT_PIPELINEPERFORMANCEBUTTON"

    '2020-07-15
    Public Const EXPORTPROJECT_PIPELINEPERFORMANCEBYTEAMROLESUMMARYBUTTON As String = "EXPORTPROJECT_PIPELINEPERFORMANCEBYTEAMROLESUMMARYBUTTON"
    Public Const EXPORTPROJECT_PIPELINEPERFORMANCEBYTEAMROLEBUTTON As String = "EXPORTPROJECT_PIPELINEPERFORMANCEBYTEAMROLEBUTTON"
    '2020-07-15

    Public Const PROJECT_PIPELINEPERFORMANCESUMMARYGRID_VIEWPROJECT_PIPELINEPERFORMANCEBUTTON As String = "PROJECT_PIPELINEPERFORMANCESUMMARYGRID_VIEWPROJECT_PIPELINEPERFORMANCEBUTTON"
    Public Const PROJECT_PIPELINEPERFORMANCEGRID_EDITPROJECTBUTTON As String = "PROJECT_PIPELINEPERFORMANCEGRID_EDITPROJECTBUTTON"

    '2020-07-15
    Public Const PROJECT_PIPELINEPERFORMANCEBYTEAMROLESUMMARYGRID_VIEWPROJECT_PIPELINEPERFORMANCEBUTTON As String = "PROJECT_PIPELINEPERFORMANCEBYTEAMROLESUMMARYGRID_VIEWPROJECT_PIPELINEPERFORMANCEBUTTON"
    ''' <summary>
    ''' The team-role buttons reuse the VIEW and EDITPROJECT suffixes of the first pair and differ
    ''' only in their grid prefix.
    ''' </summary>
    Public Const PROJECT_PIPELINEPERFORMANCEBYTEAMROLEGRID_EDITPROJECTBUTTON As String = "PROJECT_PIPELINEPERFORMANCEBYTEAMROLEGRID_EDITPROJECTBUTTON"
    '2020-07-15
End Module
End Namespace
