' Builds a landscape A4 grid report of project efficiency hours per team member, filtered by date
' range, completion state, team member, location, office, service line and whether the team member
' is active. The constructor runs the filtered query at once and throws if the cache item reports
' failure, so a Report only exists with its data already loaded. GenerateReport then wraps that
' same data in a new RalnoRoReport and calls ProjectEfficiency_ListGrid, which defines the columns
' and adds the grid section. The grid reads _report.PageType, so the report object must be created
' before the grid is built.
Imports RalnoRo.Reporting.Constants

Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers.RENNONOR
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Interfaces
Imports System.Drawing

Namespace Reports.ProjectEfficiency.Excel
    Public Class Report
        Implements IReport

#Region "Variables/Properties"
        ''' <summary>
        ''' Assigned only in GenerateReport, and each call replaces it with a fresh report.
        ''' </summary>
        Private _report As RalnoRoReport
        Private ReadOnly _dateFrom As Nullable(Of Date)
        Private ReadOnly _dateTo As Nullable(Of Date)
        Private ReadOnly _isComplete As Boolean
        Private ReadOnly _isNotComplete As Boolean
        Private ReadOnly _teamMemberUID As Nullable(Of Integer)
        Private ReadOnly _locationID As Nullable(Of Integer)
        Private ReadOnly _officeID_ServiceLineID As Nullable(Of Integer)
        Private ReadOnly _officeID As Nullable(Of Integer)
        Private ReadOnly _isTeamMemberActive As Boolean

        ''' <summary>
        ''' Holds the query result fetched once in the constructor. Both the report and the grid
        ''' section are given its Data, so they work from the same rows.
        ''' </summary>
        Private ReadOnly _projectEfficiency_ListCacheItem As CacheItem

        ''' <summary>
        ''' Returned through IReport.DocumentFileName as the name for the produced document.
        ''' </summary>
        Private _DocumentFileName As String = "Team Member Efficiency Hours Breakdown Report"
        ReadOnly Property DocumentFileName As String Implements IReport.DocumentFileName
            Get
                Return _DocumentFileName
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Stores the filter values and then loads the data, so any query failure surfaces when the
        ''' object is constructed rather than when the report is generated.
        ''' </summary>
        Public Sub New(DateFrom As Nullable(Of Date), DateTo As Nullable(Of Date), IsComplete As Boolean, IsNotComplete As Boolean,
                          TeamMemberUID As Nullable(Of Integer), LocationID As Nullable(Of Integer), OfficeID_ServiceLineID As Nullable(Of Integer), OfficeID As Nullable(Of Integer), IsTeamMemberActive As Boolean)
            _dateFrom = DateFrom
            _dateTo = DateTo
            _isComplete = IsComplete
            _isNotComplete = IsNotComplete
            _teamMemberUID = TeamMemberUID
            _locationID = LocationID
            _officeID_ServiceLineID = OfficeID_ServiceLineID
            _officeID = OfficeID

            _isTeamMemberActive = IsTeamMemberActive

            ' The data layer's Get takes the filters in its own order, starting with the
            ' not-complete flag and with three positions passed as Nothing. Keep this argument
            ' mapping in step with that signature when adding or moving filters.
            _projectEfficiency_ListCacheItem = DataLayer.ProjectEfficiency_List.Get(_isNotComplete, Nothing, _teamMemberUID, Nothing, Nothing, _locationID, _officeID, _officeID_ServiceLineID, _dateFrom, _dateTo, _isComplete, _isTeamMemberActive)
            ' Failing here means GenerateReport never has to check Success. The exception is built
            ' from the failed cache item.
            If Not _projectEfficiency_ListCacheItem.Success Then Throw New CacheItemException(_projectEfficiency_ListCacheItem)
        End Sub


        ''' <summary>
        ''' Calling this twice builds two separate reports from the same data loaded in the
        ''' constructor.
        ''' </summary>
        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            ' Must run before the grid method, which reads _report.PageType and adds its section
            ' to _report.
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _projectEfficiency_ListCacheItem.Data)

            ProjectEfficiency_ListGrid()

            Return _report
        End Function

        ''' <summary>
        ''' Columns appear left to right in call order, each with its field, type, alignment,
        ''' header, width and optional format. A header containing vbNewLine is split over two
        ''' lines.
        ''' </summary>
        Private Sub ProjectEfficiency_ListGrid()



            Dim Grid As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _projectEfficiency_ListCacheItem.Data)

            Grid.AddColumn(ProjectEfficiency_List.Fields.CLIENTNAME, ColumnType.Text, , AlignmentH.Left, "Client", , , 150)
            Grid.AddColumn(ProjectEfficiency_List.Fields.PROJECTFULLNAME, ColumnType.Text, , AlignmentH.Left, "Project", , , 200)
            Grid.AddColumn(ProjectEfficiency_List.Fields.PROJECTCOMPLEXITYNAME, ColumnType.Text, , AlignmentH.Left, "Complexity", , , 90)
            Grid.AddColumn(ProjectEfficiency_List.Fields.OFFICEID_SERVICELINENAME, ColumnType.Text, , AlignmentH.Left, "Line of" & vbNewLine & "Service", , , 150)
            Grid.AddColumn(ProjectEfficiency_List.Fields.OFFICENAME, ColumnType.Text, , AlignmentH.Left, "Office", , , 120)
            Grid.AddColumn(ProjectEfficiency_List.Fields.WORKFLOWTYPENAME, ColumnType.Text, , AlignmentH.Left, "Workflow" & vbNewLine & "Type", , , 90)

            Grid.AddColumn(ProjectEfficiency_List.Fields.ASSIGNEDTOWORKFLOWSTATUSNAME, ColumnType.Text, , AlignmentH.Left, "Current" & vbNewLine & "Status", , , 120)
            ' The format prints a two-digit day, the abbreviated month name and a four-digit year.
            Grid.AddColumn(ProjectEfficiency_List.Fields.COMPLETEDDATE, ColumnType.Text, , AlignmentH.Center, "Completed" & vbNewLine & "Date", , , 90, , , "{0:dd MMM yyyy}")
            Grid.AddColumn(ProjectEfficiency_List.Fields.TEAMROLENAME, ColumnType.Text, , AlignmentH.Left, "Team Role", , , 90)
            Grid.AddColumn(ProjectEfficiency_List.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.Text, , AlignmentH.Left, "Team Member", , , 150)
            Grid.AddColumn(ProjectEfficiency_List.Fields.JOBTITLENAME, ColumnType.Text, , AlignmentH.Left, "Job Title", , , 150)
            Grid.AddColumn(ProjectEfficiency_List.Fields.JOBTITLEGROUPNAME, ColumnType.Text, , AlignmentH.Left, "Job Title" & vbNewLine & "Peer Group", , , 150)
            Grid.AddColumn(ProjectEfficiency_List.Fields.USERGROUPNAME, ColumnType.Text, , AlignmentH.Left, "Group", , , 90)
            Grid.AddColumn(ProjectEfficiency_List.Fields.LOCATIONNAME, ColumnType.Text, , AlignmentH.Left, "Current Work" & vbNewLine & "Location", , , 150)
            Grid.AddColumn(ProjectEfficiency_List.Fields.ISTEAMMEMBERACTIVE, ColumnType.bit, , AlignmentH.Center, "Active?", , , 90)

            ' The n0 format shows no decimals and uses group separators, so 1234 appears as 1,234.
            Grid.AddColumn(ProjectEfficiency_List.Fields.TAXYEARCOUNT, ColumnType.Number, , AlignmentH.Right, "No of" & vbNewLine & "Tax Years", , , 60, , , "{0:n0}")
            Grid.AddColumn(ProjectEfficiency_List.Fields.FORMQTY, ColumnType.Number, , AlignmentH.Right, "Form Qty", , , 60, , , "{0:n0}")
            ' Unlike the hour columns after it, this column has no summary type, so standard hours
            ' get no total. The ###,0.00 format shows 1234.5 as 1,234.50 and 0 as 0.00.
            Grid.AddColumn(ProjectEfficiency_List.Fields.EFFICIENCYHOURS, ColumnType.Number, , AlignmentH.Right, "Standard" & vbNewLine & "Efficiency Hours", , , 90, , , "{0:###,0.00}")
            ' This column and the following pending, completed, override and credited hour columns
            ' use a Sum summary, giving six totals in all.
            Grid.AddColumn(ProjectEfficiency_List.Fields.PENDINGWORKABLEURGENTEFFICIENCYHOURS, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "Pending Urgent To Do" & vbNewLine & "Efficiency Hours", , , 90, , , "{0:###,0.00}")
            Grid.AddColumn(ProjectEfficiency_List.Fields.PENDINGWORKABLENONURGENTEFFICIENCYHOURS, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "Pending Non Urgent To Do" & vbNewLine & "Efficiency Hours", , , 90, , , "{0:###,0.00}")
            Grid.AddColumn(ProjectEfficiency_List.Fields.PENDINGNOTWORKABLEEFFICIENCYHOURS, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "Pending Other" & vbNewLine & "Efficiency Hours", , , 90, , , "{0:###,0.00}")

            Grid.AddColumn(ProjectEfficiency_List.Fields.COMPLETEDEFFICIENCYHOURS, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "Completed" & vbNewLine & "Efficiency Hours", , , 90, , , "{0:###,0.00}")
            Grid.AddColumn(ProjectEfficiency_List.Fields.NOTES, ColumnType.Text, , AlignmentH.Left, "Override" & vbNewLine & "Notes", , , 300)
            Grid.AddColumn(ProjectEfficiency_List.Fields.OVERRIDEEFFICIENCYHOURS, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "Override" & vbNewLine & "Efficiency Hours", , , 90, , , "{0:###,0.00}")
            Grid.AddColumn(ProjectEfficiency_List.Fields.COMPOSITEEFFICIENCYHOURS, ColumnType.Number, ColumnSummaryType.Sum, AlignmentH.Right, "Credited" & vbNewLine & "Efficiency Hours", , , 90, , , "{0:###,0.00}")

            ' Adds the finished grid as the report's only section.
            _report.AddSection(Grid, SpacerType.fixed)

        End Sub

    End Class
End Namespace
