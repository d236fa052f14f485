' Builds the pipeline and performance breakdown report as a single grid of project rows. The
' constructor fetches the rows once through the data layer, filtered by the report date and the
' parent-project flag, and throws if that fetch did not succeed, so a Report object exists only
' with usable data. GenerateReport then creates the rendering report over that data and calls the
' grid builder. The grid builder reads the page type from, and adds its section to, the report
' just created, so it must run only after _report is set.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace Reports.Project_PipelinePerformance.Excel

    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

        ''' <summary>
        ''' Not read-only because each GenerateReport call replaces it with a new report; it stays
        ''' Nothing until the first call.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
        Private ReadOnly _reportDate As Date?
        Private ReadOnly _hasNoParentProject As Boolean
        ''' <summary>
        ''' Fetched once in the constructor, so repeated GenerateReport calls render the same rows
        ''' without calling the data layer again.
        ''' </summary>
        Private ReadOnly _project_PipelinePerformanceListCacheItem As DAL.Framework.CacheItem
        Dim _DocumentFileName As String
        ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName
            Get
                Return _DocumentFileName
            End Get
        End Property

        Sub New(ReportDate As Date?, HasNoParentProject As Boolean)
            _DocumentFileName = "Pipeline & Performance Breakdown Report"
            _reportDate = ReportDate
            _hasNoParentProject = HasNoParentProject

            _project_PipelinePerformanceListCacheItem = RENNONOR.DataLayer.Project_PipelinePerformanceList.Get(_hasNoParentProject, _reportDate)
            ' Failing here stops construction, so a caller can never reach GenerateReport holding
            ' an unsuccessful cache item.
            If Not _project_PipelinePerformanceListCacheItem.Success Then _
                Throw New Structures.CacheItemException(_project_PipelinePerformanceListCacheItem)
        End Sub

        Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Portrait, _project_PipelinePerformanceListCacheItem.Data)
            ' Must follow the assignment above, because the grid builder dereferences _report for
            ' its page type and to add the section.
            Project_PipelinePerformanceListGrid()
            Return _report
        End Function

        Private Sub Project_PipelinePerformanceListGrid()

            Dim grid As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _project_PipelinePerformanceListCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.ShadingOnly)
            With grid
                .AddColumn(Project_PipelinePerformanceList.Fields.PROJECTFULLNAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Project",, , 200)
                .AddColumn(Project_PipelinePerformanceList.Fields.PROJECTCOMPLEXITYNAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Complexity",, , 120)
                .AddColumn(Project_PipelinePerformanceList.Fields.SERVICELINENAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Line of" & vbNewLine & "Service",, , 120)
                .AddColumn(Project_PipelinePerformanceList.Fields.OFFICENAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Office",, , 120)
                .AddColumn(Project_PipelinePerformanceList.Fields.WORKFLOWTYPENAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Workflow" & vbNewLine & "Type",, , 120)
                ' This is the only column with a Sum summary, so tax years are the one total the
                ' grid shows; n0 renders 1234 as 1,234.
                .AddColumn(Project_PipelinePerformanceList.Fields.TAXYEARCOUNT, RalnoRo.Reporting.Constants.ColumnType.Integer, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Right, "No of" & vbNewLine & "Tax Years", , , 60, , , "{0:n0}")
                .AddColumn(Project_PipelinePerformanceList.Fields.HASPARENTPROJECT, RalnoRo.Reporting.Constants.ColumnType.Boolean, , RalnoRo.Reporting.Constants.AlignmentH.Center, "Child" & vbNewLine & "Project?",, , 60)
                ' ###,0.### keeps up to three decimals and drops trailing zeros, so 1234.5 shows
                ' as 1,234.5 and 12 shows as 12.
                .AddColumn(Project_PipelinePerformanceList.Fields.INHOUSEDAYS, RalnoRo.Reporting.Constants.ColumnType.Integer, , RalnoRo.Reporting.Constants.AlignmentH.Right, "Days In House",, , 90, , , "{0:###,0.###}")
                .AddColumn(Project_PipelinePerformanceList.Fields.INHOUSEKPIDAYS, RalnoRo.Reporting.Constants.ColumnType.Integer, , RalnoRo.Reporting.Constants.AlignmentH.Right, "Days In House" & vbNewLine & "KPI Target",, , 60, , , "{0:n0}")
                .AddColumn(Project_PipelinePerformanceList.Fields.INHOUSEKPISTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Days In House" & vbNewLine & "Performance",, , 160)
            End With
            ' The grid is the report's only section and is added with a large spacer type.
            _report.AddSection(grid, RalnoRo.Reporting.Constants.SpacerType.Large)

        End Sub

    End Class

End Namespace
