' Keys for a details screen with two grid tabs, one grouped by assessor and one report, each with
' its grid, an export button and one row button.
Namespace ProjectQuality_AssessorPerformance.Details
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    ''' <summary>
    ''' Tab values equal their grids' values with the trailing Grid removed.
    ''' </summary>
    Public Const TAB_PROJECTQUALITY_BYASSESSOR As String = "ProjectQuality_ByAssessor"
    Public Const TAB_PROJECTQUALITY_REPORT As String = "ProjectQuality_Report"

    Public Const PROJECTQUALITY_BYASSESSORGRID As String = "ProjectQuality_ByAssessorGrid"
    Public Const PROJECTQUALITY_REPORTGRID As String = "ProjectQuality_ReportGrid"

    Public Const EXPORTPROJECTQUALITY_BYASSESSORBUTTON As String = "EXPORTPROJECTQUALITY_BYASSESSORBUTTON"
    ''' <summary>
    ''' Unlike the export button above, this name is not built from either grid's value.
    ''' </summary>
    Public Const EXPORTPROJECTQUALITY_ASSESSORBREAKDOWNBUTTON As String = "EXPORTPROJECTQUALITY_ASSESSORBREAKDOWNBUTTON"

    Public Const PROJECTQUALITY_BYASSESSORGRID_EDITPROJECTQUALITY_ASSESSORPERFORMANCEBUTTON As String = "PROJECTQUALITY_BYASSESSORGRID_EDITPROJECTQUALITY_ASSESSORPERFORMANCEBUTTON"
    Public Const PROJECTQUALITY_REPORTGRID_EDITPROJECTBUTTON As String = "PROJECTQUALITY_REPORTGRID_EDITPROJECTBUTTON"

End Module
End Namespace
