' Builds an A4 landscape grid report of quality assessments. It lists the project, completion date
' and team member details, then the three component ratings and the assessment notes. As in the
' per-role report, the constructor fetches the list once using optional filters and throws a
' CacheItemException if the fetch fails. GenerateReport wraps the data in a new RalnoRoReport and
' adds one grid section bound to the same data. Construction must come before GenerateReport, and
' the grid builder relies on _report already being set.
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace Reports.ProjectQuality_TeamMemberBreakdown.Excel
Public Class Report
    Implements IReport

    ''' <summary>
    ''' Assigned in GenerateReport. The grid builder reads it for its page type and adds its section
    ''' to it.
    ''' </summary>
    Private _report As RalnoRoReport
	''' <summary>
	''' Optional filters, stored as given and passed unchanged to the data layer.
	''' </summary>
	Private ReadOnly _dateFrom As Date?
	Private ReadOnly _dateTo As Date?
	Private ReadOnly _teamMemberUID As Integer?
	Private ReadOnly _jobTitleGroupID As Integer?
	Private ReadOnly _parentUserGroupID As Integer?
	Private ReadOnly _locationID As Integer?
	Private ReadOnly _teamRoleID As Integer?
	''' <summary>
	''' Fetched once in the constructor. Its Data backs both the report and the grid.
	''' </summary>
	Private ReadOnly _projectQuality_ReportListCacheItem As DAL.Framework.CacheItem
	Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
    Public Sub New(ByVal documentFileName As String,
                   ByVal DateFrom As Date?, ByVal DateTo As Date?,
                   ByVal TeamMemberUID As Integer?, ByVal JobTitleGroupID As Integer?, ByVal ParentUserGroupID As Integer?, ByVal LocationID As Integer?, ByVal TeamRoleID As Integer?)
        Me.DocumentFileName = documentFileName
		_dateFrom = DateFrom
		_dateTo = DateTo
		_teamMemberUID = TeamMemberUID
		_jobTitleGroupID = JobTitleGroupID
		_parentUserGroupID = ParentUserGroupID
		_locationID = LocationID
		_teamRoleID = TeamRoleID
		' The argument order differs from the constructor's: job title group, parent group, team
		' member, team role, location, then a sixth argument always passed as Nothing, then the
		' date range.
		_projectQuality_ReportListCacheItem = DataLayer.ProjectQuality_ReportList.Get(_jobTitleGroupID, _parentUserGroupID, _teamMemberUID,
                                                                                       _teamRoleID, _locationID, Nothing, _dateFrom, _dateTo)
		' Failure is raised during construction, so GenerateReport only runs on successful data.
		If Not _projectQuality_ReportListCacheItem.Success Then Throw New Structures.CacheItemException(_projectQuality_ReportListCacheItem, False, False)

    End Sub
    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
		_report = New RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _projectQuality_ReportListCacheItem.Data)

		' Must run after _report is assigned above.
		ProjectQuality_ReportListGrid()

		Return _report
    End Function
	Private Sub ProjectQuality_ReportListGrid()
		Dim grid = New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _projectQuality_ReportListCacheItem.Data)


		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.PROJECTFULLNAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Project", width:=300)
		' The format string gives a two-digit day, an abbreviated month name and a four-digit
		' year, separated by spaces.
		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.PROJECTCOMPLETEDDATE, ColumnType.StringData, alignmentH:=AlignmentH.Center, columnTitle:="Project" & vbNewLine & "Completed Date", width:=100, dataFormatString:="{0:dd MMM yyyy}")
		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Team Member", width:=150)
		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.TEAMROLENAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Team Role", width:=100)
		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.JOBTITLENAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Job Title", width:=150)
		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.JOBTITLEGROUPNAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Job Title" & vbNewLine & "Peer Group", width:=150)
		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.PARENTUSERGROUPNAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Group", width:=150)
		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.LOCATIONNAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Current Work" & vbNewLine & "Location", width:=100)
		' The average keeps exactly two decimals, e.g. 3.5 as 3.50.
		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.AVERAGEQUALITYRATING, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Avg Quality" & vbNewLine & "Rating", width:=100, dataFormatString:="{0:###,0.00}")
		' "{0:###,0.###}" shows up to three decimals and drops trailing zeros. So 4 prints as 4,
		' 3.5 as 3.5 and 3.4567 as 3.457.
		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.WORKQUALITYRATING, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Quality of" & vbNewLine & "Work", width:=100, dataFormatString:="{0:###,0.###}")
		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.PAPERQUALITYRATING, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Quality of" & vbNewLine & " Working Paper", width:=100, dataFormatString:="{0:###,0.###}")
		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.COMMSQUALITYRATING, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Comms & Critical" & vbNewLine & "Thinking", width:=100, dataFormatString:="{0:###,0.###}")
		grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.Fields.ASSESSMENTNOTES, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Assessment Notes", width:=500)

		' Adds the grid as the report's only section.
		_report.AddSection(grid)
	End Sub
End Class
End Namespace
