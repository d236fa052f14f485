' Builds the detailed timesheet compliance export, with one grid row per record of the timesheet
' KPI list. The list is filtered by date range, location, team member, job title group and parent
' user group. The constructor loads the data once and throws if the load did not succeed.
' GenerateReport then wraps that data in an A4 landscape report and adds a single grid section
' whose columns are defined in TimesheetKPI_ListGrid.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures

Namespace Reports.TimesheetKPI.Excel
	Public Class Report
		Implements RalnoRo.Reporting.Interfaces.IReport

		''' <summary>
		''' Assigned anew on each GenerateReport call, and must be set before the grid is built
		''' because the grid reads its PageType.
		''' </summary>
		Private _report As RalnoRoReport
		Private ReadOnly _dateFrom As Date?
		Private ReadOnly _dateTo As Date?
		Private ReadOnly _locationID As Integer?
		Private ReadOnly _teamMemberUID As Integer?
		Private ReadOnly _jobTitleGroupID As Integer?
		Private ReadOnly _parentUserGroupID As Integer?

		''' <summary>
		''' Loaded once in the constructor and reused by every GenerateReport call, so generating
		''' again does not reload; its Data feeds both the report and the grid.
		''' </summary>
		Private ReadOnly _timesheetKPI_ListCacheItem As CacheItem

		Public ReadOnly Property DocumentFileName As String = "Timesheet Compliance Breakdown Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

		Public Sub New(DateFrom As Date?, DateTo As Date?, LocationID As Integer?, TeamMemberUID As Integer?, JobTitleGroupID As Integer?, ParentUserGroupID As Integer?)
			_dateFrom = DateFrom
			_dateTo = DateTo
			_locationID = LocationID
			_teamMemberUID = TeamMemberUID
			_jobTitleGroupID = JobTitleGroupID
			_parentUserGroupID = ParentUserGroupID

			' The argument order differs from the constructor's: the dates and a False flag come
			' first, then job title group, location, parent user group and team member. Null
			' filters are passed through as given.
			_timesheetKPI_ListCacheItem = DataLayer.TimesheetKPI_List.Get(_dateFrom, _dateTo, False, _jobTitleGroupID, _locationID, _parentUserGroupID, _teamMemberUID)

			' Throwing here means an instance exists only after a successful load, so
			' GenerateReport never checks Success itself.
			If Not _timesheetKPI_ListCacheItem.Success Then
				Throw New CacheItemException(_timesheetKPI_ListCacheItem, False, False)
			End If
		End Sub

		Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
			' The page type chosen here is read back by the grid, so changing the page size or
			' orientation only needs this line.
			_report = New RalnoRoReport(PageTypes.A4_Landscape, _timesheetKPI_ListCacheItem.Data)

			TimesheetKPI_ListGrid()

			Return _report
		End Function

		Private Sub TimesheetKPI_ListGrid()
			' Uses the same data as the report; apart from the page type and data, the optional
			' arguments are left at their defaults or set to False.
			Dim grid As New GridSection(_report.PageType, _timesheetKPI_ListCacheItem.Data,, False,, False, , False, False, , , , , False)

			grid.AddColumn(TimesheetKPI_List.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Team Member", , , 150)
			grid.AddColumn(TimesheetKPI_List.Fields.JOBTITLENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Job Title", , , 150)
			grid.AddColumn(TimesheetKPI_List.Fields.JOBTITLEGROUPNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Job Title" & vbCrLf & "Peer Group", , , 150)
			grid.AddColumn(TimesheetKPI_List.Fields.USERGROUPNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Group", , , 90)
			grid.AddColumn(TimesheetKPI_List.Fields.LOCATIONNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Current Work" & vbCrLf & "Location", , , 90)
			' vbCrLf splits the header over two lines. The format prints a two-digit day, the
			' abbreviated month name and a four-digit year.
			grid.AddColumn(TimesheetKPI_List.Fields.TIMESHEETDATE, ColumnType.String, ColumnSummaryType.None, AlignmentH.Center, "Timesheet" & vbCrLf & "Date", , , 90, , , "{0:dd MMM yyyy}")
			' The three hour columns use a Sum summary, giving totals over all rows. The format
			' prints 1234.5 as 1,234.50 and 0 as 0.00, because of the 0 before the decimal point.
			grid.AddColumn(TimesheetKPI_List.Fields.WORKINGHOURS, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Working" & vbCrLf & "Hours", , , 90, , , "{0:###,0.00}")
			grid.AddColumn(TimesheetKPI_List.Fields.TIMESHEETHOURS, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Complaint" & vbCrLf & "Timesheet Hours", , , 90, , , "{0:###,0.00}")
			grid.AddColumn(TimesheetKPI_List.Fields.MISSINGHOURS, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Non-Compliant" & vbCrLf & "Missing Hours", , , 90, , , "{0:###,0.00}")
			' This yes/no flag is narrower than the other columns and has no summary, since there
			' is nothing to add up.
			grid.AddColumn(TimesheetKPI_List.Fields.ISMISSINGHOURS, ColumnType.Boolean, ColumnSummaryType.None, AlignmentH.Center, "Non-Compliant" & vbCrLf & "Timesheet?", , , 60)

			' Adds the grid as the report's only section.
			_report.AddSection(grid, SpacerType.Line)
		End Sub
	End Class
End Namespace
