' Builds an A4 landscape report listing DIR KPI performance rows per project and team member. The
' constructor stores the filter values and fetches the matching rows through the data layer at
' once, so it fails early if the fetch does not succeed. GenerateReport wraps that fetched data in
' a new report object and then calls the private grid builder. The grid builder defines sixteen
' columns over the same rows and adds a single grid section. The builder reads _report, so it must
' run after GenerateReport has assigned it, and it is only reached through that method.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Structures
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Namespace Reports.Project_DIRKPIPerformanceByTeamMember.Excel

    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

        ''' <summary>
        ''' Replaced on every GenerateReport call, then read by the grid builder for its page type
        ''' and as the target of AddSection.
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
        ''' Kept for the lifetime of the instance, so repeated GenerateReport calls reuse the rows
        ''' fetched in the constructor and do not query again.
        ''' </summary>
        Private ReadOnly _project_DIRKPIPerformanceByTeamMemberListCacheItem As Framework.CacheItem

        Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

        Public Sub New(DateFrom As Date?,
                       DateTo As Date?,
                       TeamRoleID As Integer?,
                       TeamMemberUID As Integer?,
                       JobTitleGroupID As Integer?,
                       ParentUserGroupID As Integer?,
                       OfficeID As Integer?,
                       WorkflowTypeID As Integer?,
                       HasNoParentProject As Boolean,
                       IsTeamMemberActive As Boolean)

            ' The file name is fixed; it does not change with the filters supplied.
            _DocumentFileName = "DIR Performance By Team Member Breakdown Report"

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

            ' The data layer takes its arguments in a different order from this constructor's
            ' parameters. HasNoParentProject is fourth, OfficeID fifth, JobTitleGroupID seventh,
            ' Nothing eighth and TeamMemberUID ninth, so keep positions aligned when adding or
            ' reordering filters.
            _project_DIRKPIPerformanceByTeamMemberListCacheItem = DataLayer.Project_DIRKPIPerformanceByTeamMemberList.Get(_dateFrom,
                                                                                                                          _dateTo,
                                                                                                                          _teamRoleID,
                                                                                                                          _hasNoParentProject,
                                                                                                                          _officeID,
                                                                                                                          _workflowTypeID,
                                                                                                                          _jobTitleGroupID,
                                                                                                                          Nothing,
                                                                                                                          _teamMemberUID,
                                                                                                                          _parentUserGroupID,
                                                                                                                          _isTeamMemberActive)

            ' A failed fetch aborts construction with CacheItemException. Any instance that exists
            ' therefore holds a successful result, which is why the report methods never check
            ' Success again.
            If Not _project_DIRKPIPerformanceByTeamMemberListCacheItem.Success Then Throw New CacheItemException(_project_DIRKPIPerformanceByTeamMemberListCacheItem, False, False)

        End Sub

        ''' <summary>
        ''' Safe to call more than once in the sense that each call starts from a new report object
        ''' built from the same cached Data, discarding the previous one.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

            ' The page type chosen here is read back through _report.PageType when the grid
            ' section is created.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _project_DIRKPIPerformanceByTeamMemberListCacheItem.Data)

            ' Must follow the assignment above, because the helper dereferences _report both for
            ' its page type and to add the section.
            Project_DIRKPIPerformanceByTeamMemberListGrid()

            Return _report

        End Function

        ''' <summary>
        ''' Configures one grid over the same Data rows passed to the report, with one column per
        ''' field.
        ''' </summary>
        Private Sub Project_DIRKPIPerformanceByTeamMemberListGrid()

            Dim _section = New GridSection(_report.PageType,
                                           _project_DIRKPIPerformanceByTeamMemberListCacheItem.Data,
                                           AbstractBorderType.TiteHeadingAndBody,
                                           False,
                                           8,
                                           False,
                                           Nothing,
                                           False, False,
                                           "Total")

            With _section

                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.PROJECTFULLNAME, headerText:="Project", width:=200)
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.PROJECTCOMPLEXITYNAME, headerText:="Complexity", width:=120)
                ' vbCrLf splits the header text onto two lines, which lets narrow columns keep
                ' readable headings; several later headers do the same.
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.OFFICEID_SERVICELINENAME, headerText:="Line of" & vbCrLf & "Service", width:=120)
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.OFFICENAME, headerText:="Office", width:=120)
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.WORKFLOWTYPENAME, headerText:="Workflow" & vbCrLf & "Type", width:=120)
                ' The format shows a two-digit day, an abbreviated month name and a four-digit
                ' year, centred in the cell.
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.COMPLETEDDATE, alignmentH:=AlignmentH.Centre, headerText:="Completed" & vbCrLf & "Date", format:="{0:dd MMM yyyy}", width:=90)
                ' Declared as a Boolean column and centred, like the Active? flag further down.
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.HASPARENTPROJECT, columnType:=ColumnType.Boolean, alignmentH:=AlignmentH.Centre, headerText:="Child" & vbCrLf & "Project?", width:=60)
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.TEAMROLENAME, headerText:="Team Role", width:=120)
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.TEAMMEMBERUSERDIPLAYNAME, headerText:="Team Member", width:=140)
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.JOBTITLENAME, headerText:="Job" & vbCrLf & "Title", width:=90)
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.JOBTITLEGROUPNAME, headerText:="Job Title" & vbCrLf & "Peer Group", width:=120)
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.USERGROUPNAME, headerText:="Group", width:=90)
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.ISTEAMMEMBERACTIVE, columnType:=ColumnType.Boolean, alignmentH:=AlignmentH.Centre, headerText:="Active?", width:=90)
                ' This is the only column given a summary, so it is the only one whose values are
                ' summed. "###,0.###" groups thousands and shows up to three decimals without
                ' trailing zeros, for example 1234.5 becomes "1,234.5" and 12 becomes "12".
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.TEAMROLEDAYS, columnType:=ColumnType.Numeric, alignmentH:=AlignmentH.Right, headerText:="Days In Role", summaryType:=ColumnSummaryType.Sum, format:="{0:###,0.###}", width:=90)
                ' The target has no summary type. "{0:n0}" rounds to a whole number with group
                ' separators, for example 1234.6 becomes "1,235".
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.ROLEKPIDAYS, columnType:=ColumnType.Numeric, alignmentH:=AlignmentH.Right, headerText:="Days In Role" & vbCrLf & "KPI Target", format:="{0:n0}", width:=90)
                _section.AddColumn(Silos.Project_DIRKPIPerformanceByTeamMemberList.Fields.ROLEKPIREPORTSTATUSNAME, headerText:="Days In Role" & vbCrLf & "Performance", width:=140)

            End With

            ' The section is attached only after all columns are defined, making it the report's
            ' sole section.
            _report.AddSection(_section)

        End Sub

    End Class

End Namespace
