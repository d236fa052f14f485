' Produces the engagement letter business terms report for one office. The constructor loads the
' office row and takes the title from it. GenerateReport creates a new A4 portrait report and adds
' the header, then the terms text. Data failures surface as CacheItemException at construction,
' not at generation.
Namespace Reports.EngagementLetterBusinessTerms.Custom

	Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport

		Private ReadOnly _reportTitle As String
		Private ReadOnly _officeCacheItem As DAL.Framework.CacheItem
		Private ReadOnly _configCacheItem As DAL.Framework.CacheItem

		Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
		Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

		''' <summary>
		''' Throws when the office read fails or does not return exactly one row, so the later
		''' Rows(0) reads always see a single row.
		''' </summary>
		Sub New(officeID As Integer?)
			_officeCacheItem = Helpers.RENNONOR.DataLayer.Office.Get(officeID)
			If Not _officeCacheItem.Success Then Throw New Structures.CacheItemException(_officeCacheItem, False, False)
			If Not _officeCacheItem.IsSingleRow Then Throw New Structures.CacheItemException(_officeCacheItem, True, False)
			_reportTitle = _officeCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Office.Fields.ENGAGEMENTLETTERTERMSTEXT)
			' The report title doubles as the document file name.
			_DocumentFileName = _reportTitle
		End Sub

		Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
			' A fresh report is created on each call; sections can only be added after this
			' assignment.
			_report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Portrait, Nothing)
			HeaderFooterSection()
			InfoSection()
			Return _report
		End Function

		''' <summary>
		''' Provides a structure for Heading,LogoImage,Title and SubTitle information of a report that is critical to Identification
		''' </summary>
		Private Sub HeaderFooterSection()
			' Passing US_Individual_Tax makes StandardHeader pick the tax logo; no subtitle is
			' set.
			_report.AddHeaderSection(StandardHeader(_reportTitle, Constants.WorkflowType.US_Individual_Tax))
		End Sub

		Private Sub InfoSection()
			' The terms text comes from the same office row loaded in the constructor.
			_report.AddTextSection(_officeCacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.Office.Fields.ENGAGEMENTLETTERTERMSINFOTEXT))
		End Sub

	End Class

End Namespace
