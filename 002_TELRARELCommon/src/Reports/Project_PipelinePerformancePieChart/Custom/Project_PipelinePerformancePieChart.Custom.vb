' Produces a landscape pie chart of project pipeline KPI performance for a given date. The
' constructor loads the summary list, filtered by the date and the parent-project flag, and throws
' CacheItemException if the read fails; an empty result is not rejected. GenerateReport hands that
' data to the report, adds the header and footer, then adds the pie section built from the same
' table.
Imports RalnoRo.Reporting.Constants

Namespace Reports.Project_PipelinePerformancePieChart.Custom

	Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport

		Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
		Private ReadOnly _reportTitle As String
		Private ReadOnly _subTitle As String
		Private ReadOnly _project_PipelinePerformanceListCacheItem As DAL.Framework.CacheItem
		Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

		Sub New(reportDate As Date, HasNoParentProject As Boolean)
			' HasNoParentProject is passed first, before the date.
			_project_PipelinePerformanceListCacheItem = Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceSummaryList.Get(HasNoParentProject, reportDate)
			If Not _project_PipelinePerformanceListCacheItem.Success Then Throw New Structures.CacheItemException(_project_PipelinePerformanceListCacheItem, False, False)
			_reportTitle = "Pipeline & Performance"
			' The format dd MMM yyyy renders a two-digit day, an abbreviated month name and a
			' four-digit year.
			_subTitle = $"In House KPI Performance - {reportDate:dd MMM yyyy}"
			_DocumentFileName = _reportTitle
		End Sub

		Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
			' Unlike the engagement reports, this one passes the data table to the report itself.
			_report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _project_PipelinePerformanceListCacheItem.Data)
			HeaderFooterSection()
			Project_PipelinePerformancePieChart()
			Return _report
		End Function

		''' <summary>
		''' Standard Header and Footer
		''' </summary>
		Private Sub HeaderFooterSection()
			' Uses the internal reporting header, so the application logo is shown rather than the
			' tax or standard logo.
			_report.AddHeaderSection(InternalReportingHeader(_reportTitle, _subTitle))
			_report.AddFooterSection(GenericFooter(Nothing))
		End Sub

		''' <summary>
		''' Pie Chart for Project Pipeline Performance Summary List
		''' </summary>
		Private Sub Project_PipelinePerformancePieChart()
			' Slices take their sizes from PROJECTCOUNT and their labels from KPISTATUSNAME, with
			' TRAFFICLIGHTID as the third field per row; the chart is 775 by 600 on the report's
			' page type.
			Dim pieSection = New RalnoRo.Reporting.Sections.PieChartSection(_report.PageType, 775, 600, _project_PipelinePerformanceListCacheItem.Data,
				DAL.Silos.Project_PipelinePerformanceSummaryList.Fields.PROJECTCOUNT,
				DAL.Silos.Project_PipelinePerformanceSummaryList.Fields.KPISTATUSNAME,
				DAL.Silos.Project_PipelinePerformanceSummaryList.Fields.TRAFFICLIGHTID,
				GraphItemPosition.Center,
				Nothing, GraphItemPosition.Left)

			' Added after the header and footer, followed by a medium spacer.
			_report.AddSection(pieSection, SpacerType.Medium)
		End Sub

	End Class

End Namespace
