' Builds a landscape grid report of efficiency and timesheet hours, one row per record returned by
' the project efficiency list query. The constructor stores the filter values and runs that query
' at once, throwing if the cache item reports failure. GenerateReport then wraps the fetched data
' in a new report object, and ProjectEfficiency_ByProjectListGrid adds a single grid section over
' the same data. The call order is constructor, then GenerateReport; the grid method depends on
' _report already existing.
Option Explicit On

Imports RalnoRo.Reporting
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Reports

Namespace Reports.ProjectEfficiency_ByProject.Excel
    ''' <summary>
    ''' Data is fetched once per instance, so a new Report must be constructed to pick up changed
    ''' filters or fresh data.
    ''' </summary>
    Public Class Report
        Implements Interfaces.IReport


#Region "Declarations"
        ''' <summary>
        ''' Stays Nothing until GenerateReport runs, and each GenerateReport call replaces it;
        ''' ProjectEfficiency_ByProjectListGrid reads its PageType, so the grid method cannot run
        ''' before it is set.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

        ''' <summary>
        ''' These filter values are used only in the constructor's query; being ReadOnly, they
        ''' always describe the data already held in the cache item.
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
        ''' Holds the query result for the lifetime of the instance; because the constructor throws
        ''' on failure, any constructed Report holds a successful result whose Data both the report
        ''' and grid read.
        ''' </summary>
        Private ReadOnly _projectEfficiency_ByProjectListCacheItem As Framework.CacheItem

        ''' <summary>
        ''' Fixed by the property initializer, so every generated document gets the same name
        ''' whatever filters were applied.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "Team Member Efficiency Hours by Project Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName


#End Region

#Region "Constructor"
        ''' <summary>
        ''' The query runs here rather than in GenerateReport, so failures surface when the report
        ''' is created, before any rendering starts.
        ''' </summary>
        Sub New(DateFrom As Date?,
                DateTo As Date?,
                IsComplete As Boolean,
                IsNotComplete As Boolean,
                TeamMemberUID As Integer?,
                LocationID As Integer?,
                OfficeID_ServiceLineID As Integer?,
                OfficeID As Integer?,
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

            ' Arguments are positional and in a different order from the constructor parameters:
            ' _isNotComplete goes second while _isComplete goes tenth, and _locationID, _officeID
            ' and _officeID_ServiceLineID are all Integer?. Swapping any two of these still
            ' compiles but filters on the wrong field, so keep this order in step with the Get
            ' signature; both Nothing arguments are passed as they stand.
            _projectEfficiency_ByProjectListCacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.Get(Nothing, _isNotComplete, _locationID, _officeID, _officeID_ServiceLineID, Nothing, _teamMemberUID, _dateFrom, _dateTo, _isComplete, _isTeamMemberActive)

            ' Wrapping the whole cache item in the exception hands the caller the failed result
            ' rather than a bare message, and stops the constructor from completing with unusable
            ' data.
            If Not _projectEfficiency_ByProjectListCacheItem.Success Then
                Throw New TELRAREL.Common.Structures.CacheItemException(_projectEfficiency_ByProjectListCacheItem)
            End If
        End Sub

#End Region

#Region "Generation"
        ''' <summary>
        ''' Each call builds a fresh report over the same cached data, so calling it twice gives two
        ''' separate report objects with identical content.
        ''' </summary>
        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements Interfaces.IReport.GenerateReport
            ' The page type chosen here flows into the grid through _report.PageType, so changing
            ' it here also changes the grid's layout page.
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _projectEfficiency_ByProjectListCacheItem.Data)

            ' Must follow the assignment above, because the grid method reads _report and adds its
            ' section to it.
            ProjectEfficiency_ByProjectListGrid()

            Return _report
        End Function

        ''' <summary>
        ''' Columns appear left to right in the order of the AddColumn calls: 14 descriptive
        ''' columns, then 6 summed hour columns, 20 in all, whose widths add to 2360 (1820 for the
        ''' descriptive ones plus 6 × 90).
        ''' </summary>
        Private Sub ProjectEfficiency_ByProjectListGrid()
            ' Takes the page type from the report so the grid is laid out for the same A4
            ' landscape page the report was created with.
            Dim gridSection As New RalnoRo.Reporting.Sections.GridSection(_report.PageType,
                                                                              _projectEfficiency_ByProjectListCacheItem.Data,
                                                                              RalnoRo.Reporting.Constants.AbstractBorderType.Inner_MajorOnly,
                                                                              False,
                                                                              8)

            ' Descriptive text columns use ColumnSummaryType.None, so they contribute nothing to
            ' the summary row.
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.CLIENTNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.Text,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.Left,
                                  "Client",
                                  width:=180)
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.PROJECTFULLNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.Text,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.Left,
                                  "Project",
                                  width:=200)
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.PROJECTCOMPLEXITYNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.Text,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.Left,
                                  "Complexity",
                                  width:=90)

            ' The vbCrLf splits the header over two lines, keeping it within the 150 width; the
            ' other two-line headers below do the same.
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.OFFICEID_SERVICELINENAME,
                                  RalnoRo.Reporting.Constants.ColumnType.Text,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.Left,
                                  "Line of" & vbCrLf & "Service",
                                  width:=150)
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.OFFICENAME,
                                  RalnoRo.Reporting.Constants.ColumnType.Text,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.Left,
                                  "Office",
                                  width:=120)
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.WORKFLOWTYPENAME,
                                  RalnoRo.Reporting.Constants.ColumnType.Text,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.Left,
                                  "Workflow" & vbCrLf & "Type",
                                  width:=90)
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.ASSIGNEDTOWORKFLOWSTATUSNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.Text,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.Left,
                                  "Current" & vbCrLf & "Status",
                                  width:=120)
            ' Declared as a Text column but given a date format string, which renders the value as
            ' a two-digit day, abbreviated month name and four-digit year; it is right-aligned,
            ' unlike the other text columns.
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.COMPLETEDDATE,
                                 RalnoRo.Reporting.Constants.ColumnType.Text,
                                 RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                 RalnoRo.Reporting.Constants.AlignmentH.Right,
                                 "Completed" & vbCrLf & "Date",
                                 width:=90,
                                 randomFormatString:="{0:dd MMM yyyy}")

            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.TEAMMEMBERUSERDISPLAYNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.Text,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.Left,
                                  "Team Member",
                                  width:=150)
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.JOBTITLENAME,
                                  RalnoRo.Reporting.Constants.ColumnType.Text,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.Left,
                                  "Job Title",
                                  width:=150)
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.JOBTITLEGROUPNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.Text,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.Left,
                                  "Job Title" & vbCrLf & "Peer Group",
                                  width:=150)
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.USERGROUPNAME,
                      RalnoRo.Reporting.Constants.ColumnType.Text,
                      RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                      RalnoRo.Reporting.Constants.AlignmentH.Left,
                      "Group",
                      width:=90)
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.LOCATIONNAME,
                                  RalnoRo.Reporting.Constants.ColumnType.Text,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.Left,
                                  "Current Work" & vbCrLf & "Location",
                                  width:=150)
            ' A Boolean column type, so the field's true/false value is rendered by the library's
            ' boolean handling rather than as formatted text.
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.ISTEAMMEMBERACTIVE,
                                  RalnoRo.Reporting.Constants.ColumnType.Boolean,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.None,
                                  RalnoRo.Reporting.Constants.AlignmentH.Right,
                                  "Active?",
                                  width:=90)

            ' Hour columns use Summation, so each gets its own total; the format {0:###,0.00}
            ' groups thousands and always shows two decimals, e.g. 1234.5 becomes "1,234.50" and
            ' 0.5 becomes "0.50" because of the 0 before the point.
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.TOTALPENDINGWORKABLEURGENTEFFICIENCYHOURS,
                                  RalnoRo.Reporting.Constants.ColumnType.Numeric,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.Summation,
                                  RalnoRo.Reporting.Constants.AlignmentH.Center,
                                  "Pending Urgent To Do" & vbCrLf & "Efficiency Hours",
                                  width:=90,
                                  randomFormatString:="{0:###,0.00}")
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.TOTALPENDINGWORKABLENONURGENTEFFICIENCYHOURS,
                                  RalnoRo.Reporting.Constants.ColumnType.Numeric,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.Summation,
                                  RalnoRo.Reporting.Constants.AlignmentH.Center,
                                  "Pending Non Urgent To Do" & vbCrLf & "Efficiency Hours",
                                  width:=90,
                                  randomFormatString:="{0:###,0.00}")
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.TOTALPENDINGNOTWORKABLEEFFICIENCYHOURS,
                                  RalnoRo.Reporting.Constants.ColumnType.Numeric,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.Summation,
                                  RalnoRo.Reporting.Constants.AlignmentH.Center,
                                  "Pending Other" & vbCrLf & "Efficiency Hours",
                                  width:=90,
                                  randomFormatString:="{0:###,0.00}")
            ' The total pending value is read from its own data field, not computed from the three
            ' pending columns before it, so its summed figure matches their sum only if the
            ' query's data does.
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.TOTALPENDINGEFFICIENCYHOURS,
                                  RalnoRo.Reporting.Constants.ColumnType.Numeric,
                                  RalnoRo.Reporting.Constants.ColumnSummaryType.Summation,
                                  RalnoRo.Reporting.Constants.AlignmentH.Center,
                                  "Total Pending" & vbCrLf & "Efficiency Hours",
                                  width:=90,
                                  randomFormatString:="{0:###,0.00}")
            ' Credited efficiency hours and timesheet hours follow the pending columns, so the
            ' last two columns compare credited effort against recorded time for each row.
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.TOTALEFFICIENCYHOURS,
                                 RalnoRo.Reporting.Constants.ColumnType.Numeric,
                                 RalnoRo.Reporting.Constants.ColumnSummaryType.Summation,
                                 RalnoRo.Reporting.Constants.AlignmentH.Center,
                                 "Credited" & vbCrLf & "Efficiency Hours",
                                 width:=90,
                                 randomFormatString:="{0:###,0.00}")
            gridSection.AddColumn(ProjectEfficiency_ByProjectList.Fields.TOTALTIMESHEETHOURS,
                                 RalnoRo.Reporting.Constants.ColumnType.Numeric,
                                 RalnoRo.Reporting.Constants.ColumnSummaryType.Summation,
                                 RalnoRo.Reporting.Constants.AlignmentH.Center,
                                 "Timesheet" & vbCrLf & "Hours",
                                 width:=90,
                                 randomFormatString:="{0:###,0.00}")

            ' The grid is the report's only section; the NewLine spacer is passed with it when it
            ' is added to _report.
            _report.AddSection(gridSection, RalnoRo.Reporting.Constants.SpacerType.NewLine)
        End Sub

#End Region

    End Class

End Namespace
