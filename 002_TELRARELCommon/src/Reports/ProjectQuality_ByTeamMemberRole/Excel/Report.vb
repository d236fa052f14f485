' Builds an A4 landscape grid report of quality-assessment figures per team member and team role.
' The data is fetched once, when the object is created. The constructor stores the seven optional
' filters and passes them to the data layer. If the fetch fails, the constructor throws a
' CacheItemException, so a constructed instance always holds successful data. GenerateReport wraps
' that data in a new RalnoRoReport, stores it in _report and adds one grid section bound to the
' same data. Callers construct first and then call GenerateReport; each call replaces the previous
' report.
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace Reports.ProjectQuality_ByTeamMemberRole.Excel
Public Class Report
    Implements IReport

    ''' <summary>
    ''' Set only by GenerateReport. The grid builder reads its PageType and adds its section to it,
    ''' so it must be assigned before the grid builder runs.
    ''' </summary>
    Private _report As RalnoRoReport
    ''' <summary>
    ''' Each filter is optional and is passed to the data layer exactly as given. None is read again
    ''' after the constructor.
    ''' </summary>
    Private ReadOnly _dateFrom As Date?
    Private ReadOnly _dateTo As Date?
    Private ReadOnly _teamMemberUID As Integer?
    Private ReadOnly _jobTitleGroupID As Integer?
    Private ReadOnly _parentUserGroupID As Integer?
    Private ReadOnly _locationID As Integer?
    Private ReadOnly _teamRoleID As Integer?
    ''' <summary>
    ''' Result of the data fetch, kept for the object's lifetime. Its Data feeds both the report and
    ''' the grid.
    ''' </summary>
    Private ReadOnly _projectQuality_ByTeamMemberRoleListCacheItem As DAL.Framework.CacheItem
    Public ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
    ''' <summary>
    ''' Loads data eagerly, so a failed fetch surfaces here rather than during GenerateReport.
    ''' </summary>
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
        ' The data layer takes the filters in a different order from this constructor: job title
        ' group, parent group, team member, team role, location, then the date range.
        _projectQuality_ByTeamMemberRoleListCacheItem = DataLayer.ProjectQuality_ByTeamMemberRoleList.Get(_jobTitleGroupID, _parentUserGroupID, _teamMemberUID,
                                                                                       _teamRoleID, _locationID, _dateFrom, _dateTo)
        ' Stops construction on failure, so GenerateReport never runs against unsuccessful data.
        If Not _projectQuality_ByTeamMemberRoleListCacheItem.Success Then Throw New Structures.CacheItemException(_projectQuality_ByTeamMemberRoleListCacheItem, False, False)

    End Sub
    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
        _report = New RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _projectQuality_ByTeamMemberRoleListCacheItem.Data)

        ' Must follow the assignment above because it reads _report.PageType.
        ProjectQuality_ByTeamMemberRoleListGrid()

        Return _report
    End Function
    ''' <summary>
    ''' Adds a single grid section with six text columns followed by nine numeric ones, each bound
    ''' to a field name of the list silo.
    ''' </summary>
    Private Sub ProjectQuality_ByTeamMemberRoleListGrid()
        Dim grid = New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _projectQuality_ByTeamMemberRoleListCacheItem.Data)


        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Team Member", width:=150)
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.TEAMROLENAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Team Role", width:=120)
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.JOBTITLENAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Job Title", width:=150)
        ' vbNewLine places a line break inside the header text, giving a two-line title.
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.JOBTITLEGROUPNAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Job Title" & vbNewLine & "Peer Group", width:=150)
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.PARENTUSERGROUPNAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Group", width:=150)
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.LOCATIONNAME, ColumnType.StringData, alignmentH:=AlignmentH.Default, columnTitle:="Current Work" & vbNewLine & "Location", width:=100)
        ' "{0:n0}" shows whole counts with group separators and no decimals, e.g. 1234 as 1,234
        ' under a comma-grouping culture.
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.TOTALRATINGCOUNT, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Total Quality" & vbNewLine & "Assessments", width:=100, dataFormatString:="{0:n0}")
        ' "{0:###,0.00}" always shows two decimals and groups thousands, so 3.456 becomes 3.46 and
        ' 1234.5 becomes 1,234.50.
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEQUALITYRATING, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Avg Quality" & vbNewLine & "Rating", width:=100, dataFormatString:="{0:###,0.00}")
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEWORKQUALITYRATING, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Avg Quality" & vbNewLine & "of Work", width:=100, dataFormatString:="{0:###,0.00}")
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEPAPERQUALITYRATING, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Avg Quality" & vbNewLine & "of Working Paper", width:=100, dataFormatString:="{0:###,0.00}")
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGECOMMSQUALITYRATING, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Avg Comms &" & vbNewLine & "Critical Thinking", width:=100, dataFormatString:="{0:###,0.00}")
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEPEERGROUPQUALITYRATING, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Avg Peer Group" & vbNewLine & "Quality Rating", width:=100, dataFormatString:="{0:###,0.00}")
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEPEERGROUPWORKQUALITYRATING, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Avg Peer Group" & vbNewLine & "Quality of Work", width:=100, dataFormatString:="{0:###,0.00}")
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEPEERGROUPPAPERQUALITYRATING, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Avg Peer Group" & vbNewLine & "Quality of Working Paper", width:=100, dataFormatString:="{0:###,0.00}")
        grid.AddColumn(TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEPEERGROUPCOMMSQUALITYRATING, ColumnType.NumberData, alignmentH:=AlignmentH.Right, columnTitle:="Avg Peer Group" & vbNewLine & "Comms & Critical Thinking", width:=100, dataFormatString:="{0:###,0.00}")


        ' The grid becomes the report's only section.
        _report.AddSection(grid)
    End Sub
End Class
End Namespace
