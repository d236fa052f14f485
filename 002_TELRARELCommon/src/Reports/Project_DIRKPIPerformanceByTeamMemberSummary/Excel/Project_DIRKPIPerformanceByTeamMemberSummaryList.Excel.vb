' Builds a spreadsheet report that breaks KPI performance down by team member. The constructor
' stores the filters and fetches all of the data at once. GenerateReport then wraps that data in
' an A4 landscape report and adds one grid section. The grid's 18 columns are grouped identity
' columns, then summed counts, then the member's percentages and the peer group's percentages.
' Because loading happens at construction, a failed fetch stops the caller before any rendering
' starts.
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.Reporting.Rendering
Imports TELRAREL.Common.Helpers.RENNONOR
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports TELRAREL.Common.Structures

Namespace Reports.Project_DIRKPIPerformanceByTeamMemberSummary.Excel

    ''' <summary>
    ''' Each instance is bound to the filter values given to its constructor and to the data loaded
    ''' for them, so a different filter set needs a new instance.
    ''' </summary>
    Public Class Report
        Implements IReport

        ''' <summary>
        ''' Only GenerateReport assigns this, so it is Nothing until the first call, and each later
        ''' call replaces it.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _dateFrom As Date?
        Private ReadOnly _dateTo As Date?
        Private ReadOnly _teamRoleID As Integer?
        Private ReadOnly _teamMemberUID As Integer?
        Private ReadOnly _jobTitleGroupID As Integer?
        Private ReadOnly _parentUserGroupID As Integer?
        Private ReadOnly _officeID As Integer?
        Private ReadOnly _workflowTypeID As Integer?
        Private ReadOnly _hasNoParentProject As Boolean
        Private ReadOnly _isTeamMemberActive As Boolean

        ''' <summary>
        ''' Holds the fetched rows; it is read again by both GenerateReport and the grid builder
        ''' instead of fetching a second time.
        ''' </summary>
        Private ReadOnly _project_DIRKPIPerformanceByTeamMemberSummaryListCacheItem As DAL.Framework.CacheItem

        Public Sub New(ByVal DateFrom As Date?,
                       ByVal DateTo As Date?,
                       ByVal TeamRoleID As Integer?,
                       ByVal TeamMemberUID As Integer?,
                       ByVal JobTitleGroupID As Integer?,
                       ByVal ParentUserGroupID As Integer?,
                       ByVal OfficeID As Integer?,
                       ByVal WorkflowTypeID As Integer?,
                       ByVal HasNoParentProject As Boolean,
                       ByVal IsTeamMemberActive As Boolean)

            _dateFrom = DateFrom
            _dateTo = DateTo
            _teamRoleID = TeamRoleID
            _teamMemberUID = TeamMemberUID
            _jobTitleGroupID = JobTitleGroupID
            _parentUserGroupID = ParentUserGroupID
            _officeID = OfficeID
            _workflowTypeID = WorkflowTypeID
            _hasNoParentProject = HasNoParentProject
            _isTeamMemberActive = IsTeamMemberActive

            ' The arguments are positional and follow the order the Get method declares, not the
            ' constructor's order. Most are Integer?, so a swapped position would still compile
            ' and filter on the wrong value.
            _project_DIRKPIPerformanceByTeamMemberSummaryListCacheItem = DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.Get(_dateFrom, _dateTo, _teamRoleID, _hasNoParentProject, _officeID, _workflowTypeID, _jobTitleGroupID, _teamMemberUID, _parentUserGroupID, _isTeamMemberActive)
            ' An unsuccessful load is raised here as CacheItemException, so an instance only
            ' exists when its data was loaded successfully.
            If _project_DIRKPIPerformanceByTeamMemberSummaryListCacheItem.Success = False Then Throw New CacheItemException(_project_DIRKPIPerformanceByTeamMemberSummaryListCacheItem)

        End Sub

        ''' <summary>
        ''' This is fixed text and does not reflect the filters, so every run of this report gets
        ''' the same file name.
        ''' </summary>
        Public Readonly Property DocumentFileName() As String Implements IReport.DocumentFileName
            Get
                Return "DIR Performance By Team Member Report"
            End Get
        End Property

        ''' <summary>
        ''' The report must be assigned before the grid builder runs, because that builder reads
        ''' _report.PageType to size its section.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _project_DIRKPIPerformanceByTeamMemberSummaryListCacheItem.Data)
            Project_DIRKPIPerformanceByTeamMemberSummaryListGrid()
            Return _report
        End Function

        Private Sub Project_DIRKPIPerformanceByTeamMemberSummaryListGrid()
            Dim section As GridSection
            ' The same data object given to the report is also bound to the grid, with an outer
            ' border and "Total" as the label of the summary row.
            section = New GridSection(_report.PageType, _project_DIRKPIPerformanceByTeamMemberSummaryListCacheItem.Data, AbstractBorderType.Outer, SummaryLabel:="Total")

            ' The text and boolean columns use the Group summary type. The vbCrLf in later headers
            ' splits a header over two lines.
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.TEAMROLENAME, ColumnType.String, ColumnSummaryType.Group, AlignmentH.Left, "Team Role", Width:=120)
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.TEAMMEMBERUSERDIPLAYNAME, ColumnType.String, ColumnSummaryType.Group, AlignmentH.Left, "Team Member", Width:=140)
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.JOBTITLENAME, ColumnType.String, ColumnSummaryType.Group, AlignmentH.Left, "Job Title", Width:=90)
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.JOBTITLEGROUPNAME, ColumnType.String, ColumnSummaryType.Group, AlignmentH.Left, "Job Title" & vbCrLf & "Peer Group", Width:=120)
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.USERGROUPNAME, ColumnType.String, ColumnSummaryType.Group, AlignmentH.Left, "Group", Width:=90)
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.ISTEAMMEMBERACTIVE, ColumnType.Boolean, ColumnSummaryType.Group, AlignmentH.Center, "Active?", Width:=90)
            ' The four count columns are the only ones marked SUM. "{0:n0}" shows them with no
            ' decimals, so 1234 appears as 1,234 with the culture's group separator.
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.WITHINKPIBYLARGEMARGINCOUNT, ColumnType.Decimal, ColumnSummaryType.SUM, AlignmentH.Right, "Within KPI" & vbCrLf & "by > 10%", Width:=90, FormatString:="{0:n0}")
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.METKPICOUNT, ColumnType.Decimal, ColumnSummaryType.SUM, AlignmentH.Right, "Within +/-10%" & vbCrLf & "of KPI", Width:=90, FormatString:="{0:n0}")
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.EXCEEDEDKPIBYSMALLMARGINCOUNT, ColumnType.Decimal, ColumnSummaryType.SUM, AlignmentH.Right, "Exceeded KPI" & vbCrLf & "by > 10%", Width:=90, FormatString:="{0:n0}")
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.EXCEEDEDKPIBYLARGEMARGINCOUNT, ColumnType.Decimal, ColumnSummaryType.SUM, AlignmentH.Right, "Exceeded KPI" & vbCrLf & "by > 50%", Width:=90, FormatString:="{0:n0}")
            ' The member's percentage columns use Group rather than SUM. "{0:p1}" multiplies by
            ' 100 and keeps one decimal, so a stored 0.125 shows as 12.5%.
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.WITHINKPIBYLARGEMARGINPERCENT, ColumnType.Decimal, ColumnSummaryType.Group, AlignmentH.Right, "Within KPI" & vbCrLf & "by > 10% (%)", Width:=90, FormatString:="{0:p1}")
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.METKPIPERCENT, ColumnType.Decimal, ColumnSummaryType.Group, AlignmentH.Right, "Within +/-10%" & vbCrLf & "of KPI (%)", Width:=90, FormatString:="{0:p1}")
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.EXCEEDEDKPIBYSMALLMARGINPERCENT, ColumnType.Decimal, ColumnSummaryType.Group, AlignmentH.Right, "Exceeded KPI" & vbCrLf & "by > 10% (%)", Width:=90, FormatString:="{0:p1}")
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.EXCEEDEDKPIBYLARGEMARGINPERCENT, ColumnType.Decimal, ColumnSummaryType.Group, AlignmentH.Right, "Exceeded KPI" & vbCrLf & "by > 50% (%)", Width:=90, FormatString:="{0:p1}")
            ' The peer-group columns are 100 wide rather than 90. Together with the earlier
            ' columns this gives 1770 width units in all, which suits the landscape page chosen in
            ' GenerateReport.
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.WITHINKPIBYLARGEMARGINPEERGROUPPERCENT, ColumnType.Decimal, ColumnSummaryType.Group, AlignmentH.Right, "Within KPI by > 10%" & vbCrLf & "Peer Group (%)", Width:=100, FormatString:="{0:p1}")
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.METKPIPEERGROUPPERCENT, ColumnType.Decimal, ColumnSummaryType.Group, AlignmentH.Right, "Within +/-10% of KPI" & vbCrLf & "Peer Group(%)", Width:=100, FormatString:="{0:p1}")
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.EXCEEDEDKPIBYSMALLMARGINPEERGROUPPERCENT, ColumnType.Decimal, ColumnSummaryType.Group, AlignmentH.Right, "Exceeded KPI by > 10%" & vbCrLf & "Peer Group (%)", Width:=100, FormatString:="{0:p1}")
            section.AddColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.EXCEEDEDKPIBYLARGEMARGINPEERGROUPPERCENT, ColumnType.Decimal, ColumnSummaryType.Group, AlignmentH.Right, "Exceeded KPI by > 50%" & vbCrLf & "Peer Group (%)", Width:=100, FormatString:="{0:p1}")


            ' This grid is the only section added. A one-line spacer follows it.
            _report.AddSection(section, SpacerType.Spacer_1_Line)
        End Sub

    End Class

End Namespace
