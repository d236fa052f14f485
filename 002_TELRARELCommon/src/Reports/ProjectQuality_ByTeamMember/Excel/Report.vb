' Builds a report of quality-assessment figures per team member, optionally filtered by date
' range, team member, job title group, parent user group and location. The constructor fetches the
' rows once through the data layer and throws if that fetch failed. GenerateReport wraps the same
' data in an A4 landscape report and adds one grid section. That grid starts with descriptive text
' columns for the member, followed by numeric rating columns.
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports SectionConstants = RalnoRo.Reporting.Constants.Sections
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures

Namespace Reports.ProjectQuality_ByTeamMember.Excel
    Public Class Report : Implements RalnoRo.Reporting.Interfaces.IReport
        ''' <summary>
        ''' Assigned by each GenerateReport call, and the grid builder reads its page type, so it
        ''' holds nothing usable before GenerateReport runs.
        ''' </summary>
        Private _report As RalnoRoReport
        ''' <summary>
        ''' The date bounds, like the integer filters below, are used only for the fetch in the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _dateFrom, _dateTo As Date?
        ''' <summary>
        ''' Optional filters that are passed straight to the data fetch, and nothing else in the
        ''' class reads them.
        ''' </summary>
        Private ReadOnly _teamMemberUID, _jobTitleGroupID, _parentUserGroupID, _locationID As Integer?
        ''' <summary>
        ''' Holds the single fetch result, shared by the report and the grid; its Success flag gates
        ''' construction.
        ''' </summary>
        Private ReadOnly _projectQuality_ByTeamMemberListCacheItem As TELRAREL.Common.DAL.Framework.CacheItem
        ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

        Public Sub New(ByVal documentFileName As String, ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal TeamMemberUID As Integer?, ByVal JobTitleGroupID As Integer?, ByVal ParentUserGroupID As Integer?, ByVal LocationID As Integer?)
            Me.DocumentFileName = documentFileName
            _dateFrom = DateFrom
            _dateTo = DateTo
            _teamMemberUID = TeamMemberUID
            _jobTitleGroupID = JobTitleGroupID
            _parentUserGroupID = ParentUserGroupID
            _locationID = LocationID

            ' Get takes the arguments in a different order from the constructor: job title group,
            ' parent user group, team member, location, then the two dates. Keep this mapping
            ' aligned when either signature changes, because swapped Integer? arguments would
            ' still compile.
            _projectQuality_ByTeamMemberListCacheItem = DataLayer.ProjectQuality_ByTeamMemberList.Get(_jobTitleGroupID, _parentUserGroupID, _teamMemberUID, _locationID, _dateFrom, _dateTo)
            ' On failure the constructor throws, so a caller never holds a Report whose data did
            ' not load.
            If Not _projectQuality_ByTeamMemberListCacheItem.Success Then
                Throw New CacheItemException(_projectQuality_ByTeamMemberListCacheItem)
            End If
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
            ' A new report is created per call, so repeated calls give independent reports over
            ' the same fetched data.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _projectQuality_ByTeamMemberListCacheItem.Data)

            ' Must follow the assignment of _report, because the grid reads _report.PageType and
            ' adds itself to _report.
            ProjectQuality_ByTeamMemberListGrid()

            Return _report
        End Function


        Private Sub ProjectQuality_ByTeamMemberListGrid()
            ' Binds the grid to the same data set the report holds, and the positional arguments
            ' go to the library as they stand.
            Dim grid As New GridSection(Me._report.PageType, Me._projectQuality_ByTeamMemberListCacheItem.Data,
                                        AbstractBorderType.All, False, 8,
                                        False, Nothing, False, False, "Total")

            ' These five text columns, left-aligned, identify the member and their job title, peer
            ' group, group and current work location.
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Team Member", "", , 150)
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.JOBTITLENAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Job Title", "", , 150)
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.JOBTITLEGROUPNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Job Title" & vbCrLf & "Peer Group", "", , 150)
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.PARENTUSERGROUPNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Group", "", , 150)
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.LOCATIONNAME, ColumnType.Text, ColumnSummaryType.None, AlignmentH.Left, "Current Work" & vbCrLf & "Location", "", , 100)
            ' The n0 format gives whole numbers with group separators, e.g. 2500 becomes "2,500".
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.TOTALRATINGCOUNT, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Total Quality" & vbCrLf & "Assessments", "", , 100, , , "{0:n0}")
            ' The ###,0.00 format rounds to two decimals with group separators, e.g. 4.125 becomes
            ' "4.13" and 1000 becomes "1,000.00". vbCrLf breaks the header onto two lines.
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Quality" & vbCrLf & "Rating", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEWORKQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Quality" & vbCrLf & "of Work", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEPAPERQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Quality" & vbCrLf & "of Working Paper", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGECOMMSQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Comms &" & vbCrLf & "Critical Thinking", "", , 100, , , "{0:###,0.00}")
            ' These four peer-group columns use the same two-decimal format as the member's own
            ' averages.
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEPEERGROUPQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Peer Group" & vbCrLf & "Quality Rating", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEPEERGROUPWORKQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Peer Group" & vbCrLf & "Quality of Work", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEPEERGROUPPAPERQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Peer Group" & vbCrLf & "Quality of Working Paper", "", , 100, , , "{0:###,0.00}")
            grid.AddColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEPEERGROUPCOMMSQUALITYRATING, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, "Avg Peer Group" & vbCrLf & "Comms & Critical Thinking", "", , 100, , , "{0:###,0.00}")

            ' The grid is the report's only section, added once it has all of its columns.
            Me._report.AddSection(grid)
        End Sub

    End Class
End Namespace
