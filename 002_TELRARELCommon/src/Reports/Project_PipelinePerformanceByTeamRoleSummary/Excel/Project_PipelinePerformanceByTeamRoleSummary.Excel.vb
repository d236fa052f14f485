' Builds a one-grid pipeline and performance summary with one row per team role. The constructor
' fetches the row data at once through the RENNONOR data layer, filtered by report date and the
' parent-project flag. If that fetch did not succeed it throws, so any constructed instance holds
' usable data. GenerateReport then creates a portrait A4 report over the same data and calls the
' grid builder. The grid builder reads the page type from that report and appends one totalled
' grid section to it.
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.DAL.Silos

Namespace Reports.Project_PipelinePerformanceByTeamRoleSummary.Excel

    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

        ''' <summary>
        ''' Nothing until GenerateReport sets it; the grid builder reads this field, so it only
        ''' works after a report has been created.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

        Private ReadOnly _reportDate As DateTime?
        Private ReadOnly _hasNoParentProject As Boolean
        ''' <summary>
        ''' Kept for the object's lifetime; the report and the grid both bind to its Data, so
        ''' repeated GenerateReport calls reuse the same rows rather than fetching again.
        ''' </summary>
        Private ReadOnly _project_PipelinePerformanceByTeamRoleSummaryListCacheItem As DAL.Framework.CacheItem

        ''' <summary>
        ''' Fixed name for the generated document; it does not vary with the report date or the
        ''' flag.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Pipeline & Performance By Role Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

        Public Sub New(ByVal ReportDate As Date?,
                       ByVal HasNoParentProject As Boolean)
            _reportDate = ReportDate
            _hasNoParentProject = HasNoParentProject
            ' The fetch happens here rather than in GenerateReport, so a data-layer failure
            ' surfaces when the report object is created, before any rendering starts.
            _project_PipelinePerformanceByTeamRoleSummaryListCacheItem = Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.Get(_hasNoParentProject, _reportDate)

            ' Throwing here means GenerateReport is never reached with a failed item.
            If Not _project_PipelinePerformanceByTeamRoleSummaryListCacheItem.Success Then
                Throw New Structures.CacheItemException(_project_PipelinePerformanceByTeamRoleSummaryListCacheItem, False, False)
            End If
        End Sub

        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
            ' Each call replaces any earlier report object, so every call returns a fresh report
            ' that gets exactly one grid section.
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(PageTypes.A4_Portrait, _project_PipelinePerformanceByTeamRoleSummaryListCacheItem.Data)

            ' Must follow the assignment above, because the grid builder reads _report.PageType
            ' and adds its section to _report.
            Project_PipelinePerformanceByTeamRoleSummaryListGrid()

            Return _report
        End Function

        Private Sub Project_PipelinePerformanceByTeamRoleSummaryListGrid()

            ' The grid binds to the same Data as the report; 'Total' labels the summary row that
            ' the Itemised columns below contribute to.
            Dim grid = New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _project_PipelinePerformanceByTeamRoleSummaryListCacheItem.Data,
                                                                      AbstractBorderType.All,
                                                                      handleSorting:=False,
                                                                      fontSize:=8,
                                                                      SummaryLabel:="Total")

            ' The only text column; it has no summary because a role name cannot be totalled.
            grid.AddColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.TEAMROLENAME, ColumnType.String, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Left,
                           headerText:="Team Role",
                           width:=UniversalDefaultWidths.PersonName)

            ' Chr(13) & Chr(10) is a carriage return plus line feed, which splits the header over
            ' two lines. '{0:n0}' adds group separators and no decimals, so 1234 shows as 1,234 in
            ' an English culture.
            grid.AddColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.TEAMROLECOUNT, ColumnType.Integer, ColumnSummaryType.Itemised,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="No of" & Chr(13) & Chr(10) & "Projects",
                           dataFormatString:="{0:n0}",
                           width:=ReportDefaultWidths.NumberOfProjects)

            ' '{0:###,0.00}' always shows two decimals and groups thousands. For example, 1234.5
            ' becomes 1,234.50, and 0 becomes 0.00 because the 0 before the point forces a leading
            ' digit.
            grid.AddColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.EFFICIENCYHOURS, ColumnType.Integer, ColumnSummaryType.Itemised,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="Available" & Chr(13) & Chr(10) & "Efficiency Hours",
                           dataFormatString:="{0:###,0.00}",
                           width:=ReportDefaultWidths.MonetaryTitles)

            ' The percentage is left out of the total row, because adding per-role shares would
            ' not give a share of the whole.
            grid.AddColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.EFFICIENCYHOURSPERCENT, ColumnType.Integer, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="Available" & Chr(13) & Chr(10) & "Efficiency Hours (%)",
                           dataFormatString:="{0:p1}",
                           width:=ReportDefaultWidths.MonetaryTitles)

            ' This column and the day counts below share the n0 format and the same width, and
            ' each one is itemised into the total row.
            grid.AddColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.ROLEWITHINCOUNT, ColumnType.Integer, ColumnSummaryType.Itemised,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="Days In Role" & Chr(13) & Chr(10) & "Within KPI",
                           dataFormatString:="{0:n0}",
                           width:=ReportDefaultWidths.MonetaryTitles)

            grid.AddColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.ROLEEXCEEDEDCOUNT, ColumnType.Integer, ColumnSummaryType.Itemised,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="Days In Role" & Chr(13) & Chr(10) & "Exceeding KPI",
                           dataFormatString:="{0:n0}",
                           width:=ReportDefaultWidths.MonetaryTitles)

            grid.AddColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.INHOUSEWITHINCOUNT, ColumnType.Integer, ColumnSummaryType.Itemised,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="Days In House" & Chr(13) & Chr(10) & "Within KPI",
                           dataFormatString:="{0:n0}",
                           width:=ReportDefaultWidths.MonetaryTitles)

            grid.AddColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.INHOUSEATRISKCOUNT, ColumnType.Integer, ColumnSummaryType.Itemised,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="Days In House" & Chr(13) & Chr(10) & "At Risk KPI",
                           dataFormatString:="{0:n0}",
                           width:=ReportDefaultWidths.MonetaryTitles)

            grid.AddColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.INHOUSEEXCEEDEDCOUNT, ColumnType.Integer, ColumnSummaryType.Itemised,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="Days In House" & Chr(13) & Chr(10) & "Exceeding KPI",
                           dataFormatString:="{0:n0}",
                           width:=ReportDefaultWidths.MonetaryTitles)

            grid.AddColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.NOTYETINHOUSECOUNT, ColumnType.Integer, ColumnSummaryType.Itemised,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="Not Yet" & Chr(13) & Chr(10) & "In House",
                           dataFormatString:="{0:n0}",
                           width:=ReportDefaultWidths.MonetaryTitles)

            ' The grid only reaches the output through this call, which appends it followed by a
            ' new-line spacer.
            _report.AddSection(grid, SpacerType.NewLine)

        End Sub

    End Class

End Namespace
