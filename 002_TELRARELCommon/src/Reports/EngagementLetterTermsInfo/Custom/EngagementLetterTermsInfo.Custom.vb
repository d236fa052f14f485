' Produces the engagement information report for US individual tax services, with a fixed title
' and subtitle and body text from the single config row. The constructor checks the config read
' and throws CacheItemException on failure or on a result that is not a single row. GenerateReport
' then builds a new A4 portrait report with the header followed by that text.
Namespace Reports.EngagementLetterTermsInfo.Custom

	Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport

		Private ReadOnly _reportTitle As String
		Private ReadOnly _subTitleText As String
		Private ReadOnly _engagementLetterCacheItem As DAL.Framework.CacheItem
		Private ReadOnly _configCacheItem As DAL.Framework.CacheItem

		Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
		Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

		Sub New()
			_reportTitle = $"US Individual Income Tax Services"
			_subTitleText = "Engagement Information"
			_configCacheItem = Helpers.RENNONOR.DataLayer.Config.Get(Nothing)
			If Not _configCacheItem.Success Then Throw New Structures.CacheItemException(_configCacheItem, False, False)
			If Not _configCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(_configCacheItem, True, False)
			' The file name is the fixed title.
			_DocumentFileName = _reportTitle
		End Sub

		Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
			' Each call starts a new report, so repeated calls do not stack sections.
			_report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Portrait, Nothing)
			HeaderFooterSection()
			InfoSection()
			Return _report
		End Function

		''' <summary>
		''' Standard Header
		''' </summary>
		Private Sub HeaderFooterSection()
			' The tax workflow type selects the tax logo, and the subtitle appears under the
			' title.
			_report.AddHeaderSection(StandardHeader(_reportTitle, Constants.WorkflowType.US_Individual_Tax, _subTitleText))
		End Sub


		Private Sub InfoSection()
			' Reads the text at generation time from the config row loaded in the constructor.
			_report.AddTextSection(_configCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.ENGAGEMENTLETTERTERMSINFOTEXT))
		End Sub

	End Class

End Namespace
