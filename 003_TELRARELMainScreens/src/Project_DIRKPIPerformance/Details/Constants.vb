' Keys for a details screen with a summary tab and a detail tab, each with its grid and export
' button, plus a view button on the summary grid and an edit-project button on the detail grid.
Namespace Project_DIRKPIPerformance.Details
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_PROJECT_DIRKPIPERFORMANCESUMMARY As String = "Project_DIRKPIPerformanceSummary"
    Public Const TAB_PROJECT_DIRKPIPERFORMANCE As String = "Project_DIRKPIPerformance"

    Public Const PROJECT_DIRKPIPERFORMANCESUMMARYGRID As String = "Project_DIRKPIPerformanceSummaryGrid"
    Public Const PROJECT_DIRKPIPERFORMANCEGRID As String = "Project_DIRKPIPerformanceGrid"

    ''' <summary>
    ''' Export names are EXPORT, then the upper-cased tab value, then BUTTON.
    ''' </summary>
    Public Const EXPORTPROJECT_DIRKPIPERFORMANCESUMMARYBUTTON As String = "EXPORTPROJECT_DIRKPIPERFORMANCESUMMARYBUTTON"
    Public Const EXPORTPROJECT_DIRKPIPERFORMANCEBUTTON As String = "EXPORTPROJECT_DIRKPIPERFORMANCEBUTTON"

    ''2023-12-29
    Public Const PROJECT_DIRKPIPERFORMANCESUMMARYGRID_VIEWDIRKPIPERFORMANCEBUTTON As String = "PROJECT_DIRKPIPERFORMANCESUMMARYGRID_VIEWDIRKPIPERFORMANCEBUTTON"
    ''2023-12-29
    Public Const PROJECT_DIRKPIPERFORMANCEGRID_EDITPROJECTBUTTON As String = "PROJECT_DIRKPIPERFORMANCEGRID_EDITPROJECTBUTTON"

End Module
End Namespace
