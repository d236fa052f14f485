' Keys for a details screen with three grid tabs: a summary, a summary by complexity, and a detail
' grid. Each tab has its grid and an export button; both summary grids have a view button and the
' detail grid has an edit-project button.
Namespace Project_DIHKPIPerformance.Details
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    ''' <summary>
    ''' Tab values equal their grids' values with the trailing Grid removed.
    ''' </summary>
    Public Const TAB_PROJECT_DIHKPIPERFORMANCESUMMARY As String = "Project_DIHKPIPerformanceSummary"

    '2021-07-07
    Public Const TAB_PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARY As String = "Project_DIHKPIPerformanceByComplexitySummary"
    '2021-07-07

    Public Const TAB_PROJECT_DIHKPIPERFORMANCE As String = "Project_DIHKPIPerformance"

    Public Const PROJECT_DIHKPIPERFORMANCESUMMARYGRID As String = "Project_DIHKPIPerformanceSummaryGrid"

    '2021-07-07
    Public Const PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARYGRID As String = "Project_DIHKPIPerformanceByComplexitySummaryGrid"

    '2021-07-07
    Public Const PROJECT_DIHKPIPERFORMANCEGRID As String = "Project_DIHKPIPerformanceGrid"

    ''' <summary>
    ''' Export names are EXPORT, then the upper-cased tab value, then BUTTON.
    ''' </summary>
    Public Const EXPORTPROJECT_DIHKPIPERFORMANCESUMMARYBUTTON As String = "EXPORTPROJECT_DIHKPIPERFORMANCESUMMARYBUTTON"

    '2021-07-07
    Public Const EXPORTPROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARYBUTTON As String = "EXPORTPROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARYBUTTON"
    '2021-07-07

    Public Const EXPORTPROJECT_DIHKPIPERFORMANCEBUTTON As String = "EXPORTPROJECT_DIHKPIPERFORMANCEBUTTON"

    ''' <summary>
    ''' Both summary view buttons end with the same VIEWPROJECT_DIHKPIPERFORMANCEBUTTON suffix and
    ''' differ only in their grid prefix.
    ''' </summary>
    Public Const PROJECT_DIHKPIPERFORMANCESUMMARYGRID_VIEWPROJECT_DIHKPIPERFORMANCEBUTTON As String = "PROJECT_DIHKPIPERFORMANCESUMMARYGRID_VIEWPROJECT_DIHKPIPERFORMANCEBUTTON"

    '2021-07-07
    Public Const PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARYGRID_VIEWPROJECT_DIHKPIPERFORMANCEBUTTON As String = "PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARYGRID_VIEWPROJECT_DIHKPIPERFORMANCEBUTTON"
    '2021-07-07
    Public Const PROJECT_DIHKPIPERFORMANCEGRID_EDITPROJECTBUTTON As String = "PROJECT_DIHKPIPERFORMANCEGRID_EDITPROJECTBUTTON"

End Module
End Namespace
