' Builds an A4 landscape grid report of CCH tax return import log rows. The constructor stores the
' filters and runs the import-log query once. If that query does not succeed, it throws a
' CacheItemException, so a failed fetch surfaces at construction rather than when the report is
' rendered. GenerateReport then wraps the fetched rows in a new report, and
' CCHTaxReturnImportLogGrid appends one grid section with seven fixed columns.
Namespace Reports.CCHTaxReturnImportLog.Excel
	Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Declarations "

		''' <summary>
		''' Assigned afresh by each GenerateReport call and read by the grid builder for its page
		''' type and to attach the section; it is Nothing until GenerateReport has run.
		''' </summary>
		Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

		' Declarations to be passed in
		Private ReadOnly _cCHImportStatusID As System.Int32?
		Private ReadOnly _dateFrom As System.DateTime?
		Private ReadOnly _dateTo As System.DateTime?
		Private ReadOnly _isSuppressed As System.Boolean
		Private ReadOnly _dBSearchText As String
		''' <summary>
		''' Holds the query result fetched once in the constructor; both the report and its grid
		''' bind to its Data, so repeated GenerateReport calls render the same rows without querying
		''' again.
		''' </summary>
		Private ReadOnly _cCHTaxReturnImportLogCacheItem As TELRAREL.Common.DAL.Framework.CacheItem
		Public ReadOnly Property DocumentFileName As String _
		Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

#End Region

#Region " Constructors "

		Public Sub New(documentFileName As String, CCHImportStatusID As System.Int32?, DateFrom As System.DateTime?, DateTo As System.DateTime?, IsSuppressed As System.Boolean, DBSearchText As String)
			' Save off the constructor arguments
			Me.DocumentFileName = documentFileName
			_cCHImportStatusID = CCHImportStatusID
			_dateFrom = DateFrom
			_dateTo = DateTo
			_isSuppressed = IsSuppressed
			_dBSearchText = DBSearchText
			' Get receives its arguments in a different positional order from this constructor,
			' with Nothing first, the search text second and the status ID fifth, so reordering
			' either list swaps filters without any compile error.
			_cCHTaxReturnImportLogCacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnImportLog.Get(Nothing, _dBSearchText, _dateFrom, _dateTo, _cCHImportStatusID, _isSuppressed)
			' Throwing here means no Report instance ever holds a failed result; callers must
			' handle CacheItemException around construction, not around GenerateReport.
			If Not _cCHTaxReturnImportLogCacheItem.Success Then Throw New TELRAREL.Common.Structures.CacheItemException(_cCHTaxReturnImportLogCacheItem, False, False)
		End Sub

#End Region

#Region " GenerateReport "

		Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport _
		Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

			' Must run before CCHTaxReturnImportLogGrid, which reads _report.PageType and adds its
			' section to this same instance.
			_report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _cCHTaxReturnImportLogCacheItem.Data)

			CCHTaxReturnImportLogGrid()

			Return _report
		End Function

#End Region

#Region " CCHTaxReturnImportLogGrid "

		Private Sub CCHTaxReturnImportLogGrid()
			Dim gridSection As RalnoRo.Reporting.Sections.GridSection
			' Outer Or Inner combines both border flags into one value; the remaining arguments
			' are positional and match the client report's grid exactly.
			gridSection = New RalnoRo.Reporting.Sections.GridSection(
				_report.PageType,
				_cCHTaxReturnImportLogCacheItem.Data,
				RalnoRo.Reporting.Constants.AbstractBorderType.Outer Or RalnoRo.Reporting.Constants.AbstractBorderType.Inner,
				False,
				8,
				False,
				Nothing,
				False,
				False,
				"Total",
				Nothing,
				Nothing,
				Nothing,
				False,
				Nothing,
				False,
				False)
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.CCHTaxReturnImportLog.Fields.CCHRETURNID,
								  RalnoRo.Reporting.Constants.ColumnType.Text,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Left,
								  "CCH ReturnID",
								  "",
								  Nothing,
								  115,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.CCHTaxReturnImportLog.Fields.CLIENTREF,
								  RalnoRo.Reporting.Constants.ColumnType.Text,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Left,
								  "CCH Client ID",
								  "",
								  Nothing,
								  75,
								  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' '{0:f0}' formats as fixed-point with no decimals and no group separators, so a value
			' of 1234.0 shows as 1234 rather than 1,234.
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.CCHTaxReturnImportLog.Fields.TAXYEAR,
								  RalnoRo.Reporting.Constants.ColumnType.Number,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Right,
								  "Tax Year",
								  "",
								  Nothing,
								  50,
								  Nothing, Nothing, "{0:f0}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' The column is typed Text but its value goes through a custom pattern: two-digit day,
			' abbreviated month name, four-digit year, then 24-hour hours and minutes, with month
			' names following the current culture.
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.CCHTaxReturnImportLog.Fields.ADDEDDATETIME,
								  RalnoRo.Reporting.Constants.ColumnType.Text,
								  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
								  RalnoRo.Reporting.Constants.AlignmentH.Center,
								  "Import Date/Time",
								  "",
								  Nothing,
								  110,
								  Nothing, Nothing, "{0:dd MMM yyyy HH:mm}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' Passes Nothing as the width where every other column gives a number; the fixed
			' widths of the other six sum to 530, leaving this column's width to the grid section.
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.CCHTaxReturnImportLog.Fields.USERERRORMESSAGE,
						  RalnoRo.Reporting.Constants.ColumnType.Text,
						  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
						  RalnoRo.Reporting.Constants.AlignmentH.Left,
						  "Error Message",
						  "",
						  Nothing,
						  Nothing,
						  Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.CCHTaxReturnImportLog.Fields.CCHIMPORTSTATUSNAME,
						   RalnoRo.Reporting.Constants.ColumnType.Text,
						   RalnoRo.Reporting.Constants.ColumnSummaryType.None,
						   RalnoRo.Reporting.Constants.AlignmentH.Left,
						   "Import Status",
						   "",
						   Nothing,
						   110,
						   Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
			' A YesNo column whose 'YesNull' string sits in the position the other columns use for
			' their format string.
			gridSection.AddColumn(TELRAREL.Common.DAL.Silos.CCHTaxReturnImportLog.Fields.ISSUPPRESSED,
						  RalnoRo.Reporting.Constants.ColumnType.YesNo,
						  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
						  RalnoRo.Reporting.Constants.AlignmentH.Center,
						  "Suppress?",
						  "",
						  Nothing,
						  70,
						  Nothing, Nothing, "YesNull", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

			' Added only after all seven columns are defined, followed by a spacer of twice the
			' row height.
			_report.AddSection(gridSection, RalnoRo.Reporting.Constants.SpacerType.twiceRowHeight)

		End Sub

#End Region

	End Class


End Namespace
