' Builds a pipeline and performance summary whose rows are KPI status names. Each row has a
' project count and a project tax-year count, each paired with its percentage share. Data is
' fetched in the constructor by report date and parent-project flag, and a failed fetch throws
' there. GenerateReport creates a portrait A4 report over that data. The grid builder, which needs
' that report to exist already, then adds one grid with a Total row.
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.DAL.Silos

Namespace Reports.Project_PipelinePerformanceSummary.Excel

    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

        Private ReadOnly _reportDate As DateTime?
        Private ReadOnly _hasNoParentProject As Boolean
        ''' <summary>
        ''' Set once at construction; both the report and its grid read Data from this item.
        ''' </summary>
        Private ReadOnly _project_PipelinePerformanceSummaryListCacheItem As DAL.Framework.CacheItem

        Public ReadOnly Property DocumentFileName As String = "Pipeline & Performance Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

        Public Sub New(ByVal ReportDate As Date?,
                       ByVal HasNoParentProject As Boolean)
            _reportDate = ReportDate
            _hasNoParentProject = HasNoParentProject
            _project_PipelinePerformanceSummaryListCacheItem = Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceSummaryList.Get(_hasNoParentProject, _reportDate)

            ' Construction stops here, so a failed item never reaches GenerateReport.
            If Not _project_PipelinePerformanceSummaryListCacheItem.Success Then
                Throw New Structures.CacheItemException(_project_PipelinePerformanceSummaryListCacheItem, False, False)
            End If
        End Sub

        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
            ' Replaced on each call; the grid builder then uses it for its page type and as the
            ' target of AddSection.
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(PageTypes.A4_Portrait, _project_PipelinePerformanceSummaryListCacheItem.Data)

            Project_PipelinePerformanceSummaryListGrid()

            Return _report
        End Function

        Private Sub Project_PipelinePerformanceSummaryListGrid()

            Dim grid = New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _project_PipelinePerformanceSummaryListCacheItem.Data,
                                                                      AbstractBorderType.All,
                                                                      handleSorting:=False,
                                                                      fontSize:=8,
                                                                      SummaryLabel:="Total")

            ' No width is passed here, unlike every other column, so this column relies on the
            ' grid's default width.
            grid.AddColumn(Project_PipelinePerformanceSummaryList.Fields.KPISTATUSNAME, ColumnType.String, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Left,
                           headerText:="Days In House" & Chr(13) & Chr(10) & "Performance")

            grid.AddColumn(Project_PipelinePerformanceSummaryList.Fields.PROJECTCOUNT, ColumnType.Integer, ColumnSummaryType.Itemised,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="No of" & Chr(13) & Chr(10) & "Projects",
                           dataFormatString:="{0:n0}",
                           width:=ReportDefaultWidths.NumberOfProjects)

            ' '{0:p1}' multiplies by 100 and keeps one decimal, so 0.256 shows as roughly 25.6%.
            ' Shares are not summed into the total row.
            grid.AddColumn(Project_PipelinePerformanceSummaryList.Fields.PROJECTPERCENT, ColumnType.Decimal, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="%",
                           dataFormatString:="{0:p1}",
                           width:=ReportDefaultWidths.NumberOfProjects)

            ' Counts and shares come in pairs, and each pair uses one width. The count is itemised
            ' into the total row and the share is not.
            grid.AddColumn(Project_PipelinePerformanceSummaryList.Fields.PROJECTTAXYEARCOUNT, ColumnType.Integer, ColumnSummaryType.Itemised,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="No of Project" & Chr(13) & Chr(10) & "Tax Years",
                           dataFormatString:="{0:n0}",
                           width:=ReportDefaultWidths.InBatch)

            grid.AddColumn(Project_PipelinePerformanceSummaryList.Fields.PROJECTTAXYEARPERCENT, ColumnType.Decimal, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="%",
                           dataFormatString:="{0:p1}",
                           width:=ReportDefaultWidths.InBatch)

            ' Adds the grid as the report's only section, followed by a new-line spacer.
            _report.AddSection(grid, SpacerType.NewLine)

        End Sub

    End Class

End Namespace
