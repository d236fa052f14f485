' Builds the summary timesheet compliance export, with one grid row per record of the timesheet
' KPI summary list. Each row carries counts of compliant, non-compliant and total timesheet days,
' plus compliance percentages for the row and its peer group. The constructor uses the filters
' once to load the data, and a failed load throws before the object exists. GenerateReport wraps
' the loaded data in an A4 landscape report and adds one grid section whose columns are set up in
' TimesheetKPI_SummaryListGrid.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures

Namespace Reports.TimesheetKPI_Summary.Excel
Public Class Report
	Implements RalnoRo.Reporting.Interfaces.IReport


	''' <summary>
	''' Replaced on each GenerateReport call, and must be set before TimesheetKPI_SummaryListGrid
	''' runs because the grid reads its PageType.
	''' </summary>
	Private _report As RalnoRoReport
	Private ReadOnly _dateFrom As Date?
	Private ReadOnly _dateTo As Date?
	Private ReadOnly _locationID As Integer?
	Private ReadOnly _teamMemberUID As Integer?
	Private ReadOnly _jobTitleGroupID As Integer?
	Private ReadOnly _parentUserGroupID As Integer?

	''' <summary>
	''' Loaded once in the constructor; every later GenerateReport call reuses this same result
	''' instead of querying again.
	''' </summary>
	Private ReadOnly _timesheetKPI_SummaryListCacheItem As CacheItem

	Public ReadOnly Property DocumentFileName As String = "Timesheet Compliance Summary Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

	Public Sub New(DateFrom As Date?, DateTo As Date?, LocationID As Integer?, TeamMemberUID As Integer?, JobTitleGroupID As Integer?, ParentUserGroupID As Integer?)
		_dateFrom = DateFrom
		_dateTo = DateTo
		_locationID = LocationID
		_teamMemberUID = TeamMemberUID
		_jobTitleGroupID = JobTitleGroupID
		_parentUserGroupID = ParentUserGroupID

		' Unlike the detail list call, this one has no Boolean flag after the dates. The remaining
		' filters still follow a different order from the constructor's parameters: job title
		' group, location, parent user group, team member.
		_timesheetKPI_SummaryListCacheItem = DataLayer.TimesheetKPI_SummaryList.Get(_dateFrom, _dateTo, _jobTitleGroupID, _locationID, _parentUserGroupID, _teamMemberUID)

		' Throwing here means callers never receive a report object whose data failed to load.
		If Not _timesheetKPI_SummaryListCacheItem.Success Then
			Throw New CacheItemException(_timesheetKPI_SummaryListCacheItem, False, False)
		End If
	End Sub

	Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
		' The grid takes its page type from this object, so landscape applies to the grid as well.
		_report = New RalnoRoReport(PageTypes.A4_Landscape, _timesheetKPI_SummaryListCacheItem.Data)

		TimesheetKPI_SummaryListGrid()

		Return _report
	End Function

	Private Sub TimesheetKPI_SummaryListGrid()
		' Binds the grid to the same loaded data as the report; the optional arguments are left at
		' their defaults or set to False.
		Dim grid As New GridSection(_report.PageType, _timesheetKPI_SummaryListCacheItem.Data,, False,, False, , False, False, , , , , False)

		grid.AddColumn(TimesheetKPI_SummaryList.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Team Member", , , 150)
		grid.AddColumn(TimesheetKPI_SummaryList.Fields.JOBTITLENAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Job Title", , , 150)
		grid.AddColumn(TimesheetKPI_SummaryList.Fields.JOBTITLEGROUPNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Job Title" & vbCrLf & "Peer Group", , , 150)
		grid.AddColumn(TimesheetKPI_SummaryList.Fields.USERGROUPNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Group", , , 90)
		grid.AddColumn(TimesheetKPI_SummaryList.Fields.LOCATIONNAME, ColumnType.String, ColumnSummaryType.None, AlignmentH.Left, "Current Work" & vbCrLf & "Location", , , 90)
		' The day counts are typed Decimal but shown with n0, which rounds away decimals: 1234
		' prints as 1,234 with the culture's group separator. Each count column is summed into a
		' total.
		grid.AddColumn(TimesheetKPI_SummaryList.Fields.NONCOMPLIANTTIMESHEETDAYS, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Non-Compliant" & vbCrLf & "Timesheet Days", , , 60, , , "{0:n0}")
		grid.AddColumn(TimesheetKPI_SummaryList.Fields.COMPLIANTTIMESHEETDAYS, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Compliant" & vbCrLf & "Timesheet Days", , , 60, , , "{0:n0}")
		grid.AddColumn(TimesheetKPI_SummaryList.Fields.TOTALTIMESHEETDAYS, ColumnType.Decimal, ColumnSummaryType.Sum, AlignmentH.Right, "Total" & vbCrLf & "Timesheet Days", , , 60, , , "{0:n0}")
		' p1 multiplies by 100 and keeps one decimal, so a stored 0.875 prints as 87.5 with the
		' culture's percent sign. No summary is taken, because adding row percentages would not
		' give a percentage.
		grid.AddColumn(TimesheetKPI_SummaryList.Fields.COMPLIANTTIMESHEETPERCENT, ColumnType.Decimal, ColumnSummaryType.None, AlignmentH.Right, "Compliant" & vbCrLf & "Timesheet (%)", , , 90, , , "{0:p1}")
		' Formatted like the row's own percentage and placed beside it, so each row can be
		' compared with its job title peer group figure.
		grid.AddColumn(TimesheetKPI_SummaryList.Fields.PEERGROUPCOMPLIANTTIMESHEETPERCENT, ColumnType.Decimal, ColumnSummaryType.None, AlignmentH.Right, "Peer Group Compliant" & vbCrLf & "Timesheet (%)", , , 90, , , "{0:p1}")

		' Adds the grid as the report's only section.
		_report.AddSection(grid, SpacerType.Line)
	End Sub

End Class
End Namespace
