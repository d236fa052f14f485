' Builds the pipeline and performance report broken down by team role, as one grid on a landscape
' page. The constructor loads the rows once from the data layer, using the report date and the
' parent-project flag, and throws a CacheItemException when the load fails. GenerateReport creates
' the rendering report over those rows and then fills it through the grid builder. The grid
' builder depends on _report already being set, both for its page type and for adding the section.
' The grid shows per-role days next to in-house days, and each has its own KPI target and
' performance status.
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace Reports.Project_PipelinePerformanceByTeamRole.Excel

    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

        ''' <summary>
        ''' This field is replaced on every GenerateReport call and is Nothing until the first one,
        ''' so the grid builder cannot run before that call.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
        Private ReadOnly _reportDate As Date?
        Private ReadOnly _hasNoParentProject As Boolean
        ''' <summary>
        ''' Loaded only in the constructor, so every GenerateReport call on one instance renders the
        ''' same rows.
        ''' </summary>
        Private ReadOnly _project_PipelinePerformanceByTeamRoleListCacheItem As DAL.Framework.CacheItem
        Dim _DocumentFileName As String
        ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName
            Get
                Return _DocumentFileName
            End Get
        End Property

        Sub New(ReportDate As Date?, HasNoParentProject As Boolean)
            _DocumentFileName = "Pipeline & Performance By Role Breakdown Report"
            _reportDate = ReportDate
            _hasNoParentProject = HasNoParentProject

            _project_PipelinePerformanceByTeamRoleListCacheItem = RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.Get(_hasNoParentProject, _reportDate)
            ' Throwing here means a constructed Report always holds a successful cache item.
            If Not _project_PipelinePerformanceByTeamRoleListCacheItem.Success Then _
                Throw New Structures.CacheItemException(_project_PipelinePerformanceByTeamRoleListCacheItem)
        End Sub

        Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
            ' The page is landscape; the seventeen column widths below sum to 1760, against 1110
            ' for the ten columns of the portrait project-level report.
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _project_PipelinePerformanceByTeamRoleListCacheItem.Data)
            Project_PipelinePerformanceByTeamRoleListGrid()
            Return _report
        End Function

        Private Sub Project_PipelinePerformanceByTeamRoleListGrid()

            Dim grid As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _project_PipelinePerformanceByTeamRoleListCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.ShadingOnly)
            With grid
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.PROJECTFULLNAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Project",, , 200)
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.PROJECTCOMPLEXITYNAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Complexity",, , 120)
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.SERVICELINENAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Line of" & vbNewLine & "Service",, , 120)
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.OFFICENAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Office",, , 120)
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.WORKFLOWTYPENAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Workflow" & vbNewLine & "Type",, , 120)
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.HASPARENTPROJECT, RalnoRo.Reporting.Constants.ColumnType.Boolean, , RalnoRo.Reporting.Constants.AlignmentH.Center, "Child" & vbNewLine & "Project?",, , 60)
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.TEAMROLENAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Team Role",, , 120)
                ' Unlike the project-level report, tax years carry no summary in this grid.
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.TAXYEARCOUNT, RalnoRo.Reporting.Constants.ColumnType.Integer, , RalnoRo.Reporting.Constants.AlignmentH.Right, "No of" & vbNewLine & "Tax Years",, , 60, , , "{0:n0}")
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.FORMQTY, RalnoRo.Reporting.Constants.ColumnType.Integer, , RalnoRo.Reporting.Constants.AlignmentH.Right, "Form Qty",, , 60, , , "{0:n0}")
                ' ###,0.00 always shows two decimals, so 1234.5 renders as 1,234.50 and 8 renders
                ' as 8.00.
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.EFFICIENCYHOURS, RalnoRo.Reporting.Constants.ColumnType.Integer, , RalnoRo.Reporting.Constants.AlignmentH.Right, "Standard" & vbNewLine & "Efficiency Hours",, , 90, , , "{0:###,0.00}")
                ' This is the only column given a Sum summary here, so available efficiency hours
                ' are the one total the grid shows.
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.PROJECTEFFICIENCYHOURS, RalnoRo.Reporting.Constants.ColumnType.Integer, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Right, "Available" & vbNewLine & "Efficiency Hours",, , 90, , , "{0:###,0.00}")
                ' Days in role, its KPI target and its status mirror the in-house trio that
                ' follows; ###,0.### shows 2.25 as 2.25 and 3 as 3.
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.TEAMROLEDAYS, RalnoRo.Reporting.Constants.ColumnType.Integer, , RalnoRo.Reporting.Constants.AlignmentH.Right, "Days In Role",, , 90, , , "{0:###,0.###}")
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.ROLEKPIDAYS, RalnoRo.Reporting.Constants.ColumnType.Integer, , RalnoRo.Reporting.Constants.AlignmentH.Right, "Days In Role" & vbNewLine & "KPI Target",, , 90, , , "{0:n0}")
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.ROLEKPISTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Days In Role" & vbNewLine & "Performance",, , 120)
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.INHOUSEDAYS, RalnoRo.Reporting.Constants.ColumnType.Integer, , RalnoRo.Reporting.Constants.AlignmentH.Right, "Days In House",, , 90, , , "{0:###,0.###}")
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.INHOUSEKPIDAYS, RalnoRo.Reporting.Constants.ColumnType.Integer, , RalnoRo.Reporting.Constants.AlignmentH.Right, "Days In House" & vbNewLine & "KPI Target",, , 90, , , "{0:n0}")
                .AddColumn(Project_PipelinePerformanceByTeamRoleList.Fields.INHOUSEKPISTATUSNAME, RalnoRo.Reporting.Constants.ColumnType.Text, , , "Days In House" & vbNewLine & "Performance",, , 120)
            End With
            ' The finished grid is added as the report's only section, with a large spacer type.
            _report.AddSection(grid, RalnoRo.Reporting.Constants.SpacerType.Large)

        End Sub

    End Class

End Namespace
