' Builds an A4 landscape table of efficiency hours and timesheet hours, one row per record
' returned for client and team member. The constructor stores the filter values and fetches the
' data at once through the data layer. If that cache item does not report success, it throws, so
' an instance exists only with loaded data. GenerateReport wraps the same data in a new
' RalnoRoReport and then calls the grid builder. The grid builder needs _report already assigned,
' so it must run after that assignment.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Enums
Imports RalnoRo.Reporting.Enums
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants

Namespace Reports.ProjectEfficiency_ByClient.Excel

Public Class Report : Implements IReport

    ''' <summary>
    ''' Nothing until GenerateReport runs. Each call to GenerateReport replaces it with a fresh
    ''' report, so repeated calls do not stack grid sections.
    ''' </summary>
    Private _report As RalnoRoReport

    ''' <summary>
    ''' The filter fields are read only in the constructor, to build the data request. Changing them
    ''' afterwards would not change the loaded data.
    ''' </summary>
    Private ReadOnly _dateFrom As Date?
    Private ReadOnly _dateTo As Date?
    Private ReadOnly _isComplete As Boolean
    Private ReadOnly _isNotComplete As Boolean
    Private ReadOnly _teamMemberUID As Integer?
    Private ReadOnly _locationID As Integer?
    Private ReadOnly _officeID_ServiceLineID As Integer?
    Private ReadOnly _officeID As Integer?
    Private ReadOnly _isTeamMemberActive As Boolean

    ''' <summary>
    ''' Holds the fetch result. Its Success flag is checked once in the constructor, and its Data
    ''' feeds both the report and the grid.
    ''' </summary>
    Private ReadOnly _projectEfficiency_ByClientListCacheItem As CacheItem

    ''' <summary>
    ''' Fixed name, whatever the filters were.
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = "Team Member Efficiency Hours by Client Report" Implements IReport.DocumentFileName

    Public Sub New(DateFrom As Date?, DateTo As Date?,
                    IsComplete As Boolean, IsNotComplete As Boolean,
                    TeamMemberUID As Integer?, LocationID As Integer?,
                    OfficeID_ServiceLineID As Integer?, OfficeID As Integer?,
                    IsTeamMemberActive As Boolean)

        _dateFrom = DateFrom
        _dateTo = DateTo
        _isComplete = IsComplete
        _isNotComplete = IsNotComplete
        _teamMemberUID = TeamMemberUID
        _locationID = LocationID
        _officeID_ServiceLineID = OfficeID_ServiceLineID
        _officeID = OfficeID
        _isTeamMemberActive = IsTeamMemberActive


        ' Arguments go by position, and their order differs from the constructor's. The first
        ' three slots are Nothing, office comes before office/service line, not-complete comes
        ' before the dates, and complete comes after them. Keep this exact order when editing.
        _projectEfficiency_ByClientListCacheItem = RENNONOR.DataLayer.ProjectEfficiency_ByClientList.Get(
                                         Nothing,
                                         Nothing,
                                         Nothing,
                                         _teamMemberUID,
                                         _locationID,
                                         _officeID,
                                         _officeID_ServiceLineID,
                                         _isNotComplete,
                                         _dateFrom, _dateTo,
                                         _isComplete,
                                         _isTeamMemberActive)


        ' A failed fetch stops construction here, so GenerateReport never sees unloaded data.
        If Not _projectEfficiency_ByClientListCacheItem.Success Then
            Throw New CacheItemException(_projectEfficiency_ByClientListCacheItem, False, False)
        End If
    End Sub
    Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport

        ' The report and the grid below both receive the same Data object.
        _report = New RalnoRoReport(PageTypes.A4_Landscape, _projectEfficiency_ByClientListCacheItem.Data)
        ProjectEfficiency_ByClientListGrid()
        Return _report

    End Function
    Private Sub ProjectEfficiency_ByClientListGrid()

        ' The grid reads the same rows as the report and draws a bottom border.
        Dim grid As New GridSection(_report.PageType, _projectEfficiency_ByClientListCacheItem.Data, AbstractBorderType.Bottom, False, 8, False, Nothing, False, False, "Total", Nothing, Nothing, Nothing, False, Nothing, False, False)
        ' Text columns use a Count summary. The first four are 150 wide and the remaining columns
        ' are 90.
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.CLIENTNAME, ColumnType.String, ColumnSummaryType.Count, AlignmentH.Left, "Client", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.String, ColumnSummaryType.Count, AlignmentH.Left, "Team Member", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.JOBTITLENAME, ColumnType.String, ColumnSummaryType.Count, AlignmentH.Left, "Job Title", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' vbCrLf splits the header over two lines. For example, this header shows "Job Title"
        ' above "Peer Group".
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.JOBTITLEGROUPNAME, ColumnType.String, ColumnSummaryType.Count, AlignmentH.Left, "Job Title" & vbCrLf & "Peer Group", "", Nothing, 150, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.USERGROUPNAME, ColumnType.String, ColumnSummaryType.Count, AlignmentH.Left, "Group", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.LOCATIONNAME, ColumnType.String, ColumnSummaryType.Count, AlignmentH.Left, "Current Work" & vbCrLf & "Location", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' The Boolean active flag is centred and, like the text columns, summarised by Count.
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.ISTEAMMEMBERACTIVE, ColumnType.Boolean, ColumnSummaryType.Count, AlignmentH.Center, "Active?", "", Nothing, 90, Nothing, Nothing, Nothing, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' Numeric columns are right-aligned and summed. The format "{0:###,0.00}" groups thousands
        ' and always shows two decimals, so 1234.5 shows as "1,234.50" and 0 shows as "0.00".
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.TOTALPENDINGWORKABLEURGENTEFFICIENCYHOURS, ColumnType.Numeric, ColumnSummaryType.Sum, AlignmentH.Right, "Pending Urgent To Do" & vbCrLf & "Efficiency Hours", "", Nothing, 90, Nothing, Nothing, "{0:###,0.00}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.TOTALPENDINGWORKABLENONURGENTEFFICIENCYHOURS, ColumnType.Numeric, ColumnSummaryType.Sum, AlignmentH.Right, "Pending Non Urgent To Do" & vbCrLf & "Efficiency Hours", "", Nothing, 90, Nothing, Nothing, "{0:###,0.00}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.TOTALPENDINGNOTWORKABLEEFFICIENCYHOURS, ColumnType.Numeric, ColumnSummaryType.Sum, AlignmentH.Right, "Pending Other" & vbCrLf & "Efficiency Hours", "", Nothing, 90, Nothing, Nothing, "{0:###,0.00}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        ' This column is read straight from its own field and summed like the others. The grid
        ' does not compute it from the three pending columns before it.
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.TOTALPENDINGEFFICIENCYHOURS, ColumnType.Numeric, ColumnSummaryType.Sum, AlignmentH.Right, "Total Pending" & vbCrLf & "Efficiency Hours", "", Nothing, 90, Nothing, Nothing, "{0:###,0.00}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

        ' Credited hours and timesheet hours close the table and use the same sum and format as
        ' the pending columns.
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.TOTALEFFICIENCYHOURS, ColumnType.Numeric, ColumnSummaryType.Sum, AlignmentH.Right, "Credited" & vbCrLf & "Efficiency Hours", "", Nothing, 90, Nothing, Nothing, "{0:###,0.00}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)
        grid.AddColumn(ProjectEfficiency_ByClientList.Fields.TOTALTIMESHEETHOURS, ColumnType.Numeric, ColumnSummaryType.Sum, AlignmentH.Right, "Timesheet" & vbCrLf & "Hours", "", Nothing, 90, Nothing, Nothing, "{0:###,0.00}", False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False)

        ' The grid is added only after all columns are defined. It is the report's only section,
        ' and a medium spacer follows it.
        _report.AddSection(grid, SpacerType.Medium)

    End Sub

End Class

End Namespace
