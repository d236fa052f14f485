' Builds a landscape A4 timesheet listing for the RalnoRo reporting interface from one cached data
' set. The constructor stores the eleven nullable filters, fetches the matching timesheet rows
' through the data-layer helper, and throws if that fetch did not succeed. A constructed instance
' therefore always holds a successful cache item. GenerateReport then wraps that data in a new
' report and calls Timesheet_ListGrid, which adds one grid section of twelve columns bound to the
' same rows. The report object is kept in a field so the grid builder can read its page type and
' add its section to it.
Namespace Reports.Timesheets.Excel
    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Class-Level Declarations "

        ''' <summary>
        ''' Stays Nothing until GenerateReport runs, and each call replaces it, so
        ''' Timesheet_ListGrid must never run before that assignment.
        ''' </summary>
        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport
        Private ReadOnly _timesheetYear As Nullable(Of Integer)
        Private ReadOnly _teamMemberUID As Nullable(Of Integer)
        Private ReadOnly _timesheetTypeID As Nullable(Of Integer)
        Private ReadOnly _clientID As Nullable(Of Integer)
        Private ReadOnly _projectID As Nullable(Of Integer)
        Private ReadOnly _timesheetSubTypeID As Nullable(Of Integer)
        Private ReadOnly _costCentreID As Nullable(Of Integer)
        Private ReadOnly _locationID As Nullable(Of Integer)
        Private ReadOnly _officeID As Nullable(Of Integer)
        Private ReadOnly _dateFrom As Nullable(Of Date)
        Private ReadOnly _dateTo As Nullable(Of Date)

        ''' <summary>
        ''' Filled once in the constructor and shared by the report and the grid section, so both
        ''' are bound to the same rows.
        ''' </summary>
        Private ReadOnly _timesheet_ListCacheItem As DAL.Framework.CacheItem

        ''' <summary>
        ''' Assigned only here, so every instance returns this fixed name through DocumentFileName.
        ''' </summary>
        Private _DocumentFileName As String = "Timesheets Report"

#End Region ' Class-Level Declarations

#Region " Properties "

        Public ReadOnly Property DocumentFileName As String Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName
            Get
                Return _DocumentFileName
            End Get
        End Property

#End Region ' Properties

#Region " Constructors and Disposers "

        Public Sub New(ByVal TimesheetYear As Nullable(Of Integer), ByVal TeamMemberUID As Nullable(Of Integer), ByVal TimesheetTypeID As Nullable(Of Integer), ByVal ClientID As Nullable(Of Integer), ByVal ProjectID As Nullable(Of Integer), ByVal TimesheetSubTypeID As Nullable(Of Integer), ByVal CostCentreID As Nullable(Of Integer), ByVal LocationID As Nullable(Of Integer), ByVal OfficeID As Nullable(Of Integer), ByVal DateFrom As Nullable(Of Date), ByVal DateTo As Nullable(Of Date))
            ' Set our member variables
            _timesheetYear = TimesheetYear
            _teamMemberUID = TeamMemberUID
            _timesheetTypeID = TimesheetTypeID
            _clientID = ClientID
            _projectID = ProjectID
            _timesheetSubTypeID = TimesheetSubTypeID
            _costCentreID = CostCentreID
            _locationID = LocationID
            _officeID = OfficeID

            _dateFrom = DateFrom
            _dateTo = DateTo

            ' The helper takes the filters in its own order (location first, then team member,
            ' cost centre and so on), not the constructor's order. A change to either signature
            ' must keep these positions matched. Null filters are passed through unchanged.
            _timesheet_ListCacheItem = Helpers.RENNONOR.DataLayer.Timesheet_List.Get(_locationID, _teamMemberUID, _costCentreID, _projectID, _timesheetTypeID, _timesheetYear, _dateFrom, _dateTo, _officeID, _clientID, _timesheetSubTypeID)
            ' Failing here stops construction, so GenerateReport never works with an unsuccessful
            ' item or its data.
            If Not _timesheet_ListCacheItem.Success Then
                Throw New TELRAREL.Common.Structures.CacheItemException(_timesheet_ListCacheItem, False, False)
            End If

        End Sub

        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
            ' Create our report and bind it to our data.
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _timesheet_ListCacheItem.Data)
            ' Must follow the assignment above, because the grid reads _report.PageType and adds
            ' itself to _report.
            Timesheet_ListGrid()
            Return _report

        End Function


#End Region ' Constructors and Disposers
#Region " Private Sub/Functions "

        Private Sub Timesheet_ListGrid()

            ' The grid takes the report's page type and the same data as the report. Row totals
            ' are off, and "Total" labels the summary row that carries the hours sum set up below.
            Dim gridSection As New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _timesheet_ListCacheItem.Data, RalnoRo.Reporting.Constants.AbstractBorderType.HorizontalLinesOnlyWithHeadersAndFooters, False, 8, showRowTotals:=False, summaryRowLabel:="Total")

            ' Columns are registered in the order of these calls, and each header splits onto two
            ' lines wherever vbCrLf appears.
            gridSection.AddColumn(DAL.Silos.Timesheet_List.Fields.LOCATIONNAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Work" & vbCrLf & "Location", width:=100)
            gridSection.AddColumn(DAL.Silos.Timesheet_List.Fields.TEAMMEMBERUSERDISPLAYNAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Team" & vbCrLf & "Member", width:=120)
            gridSection.AddColumn(DAL.Silos.Timesheet_List.Fields.CLIENTNAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Client", width:=120)
            gridSection.AddColumn(DAL.Silos.Timesheet_List.Fields.OFFICENAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Office", width:=120)
            gridSection.AddColumn(DAL.Silos.Timesheet_List.Fields.COSTCENTRENAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Regions", width:=120)
            gridSection.AddColumn(DAL.Silos.Timesheet_List.Fields.TIMESHEETTYPENAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Timesheet" & vbCrLf & "Type", width:=100)
            gridSection.AddColumn(DAL.Silos.Timesheet_List.Fields.TIMESHEETSUBTYPENAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Internal" & vbCrLf & "Task Type", width:=100)
            gridSection.AddColumn(DAL.Silos.Timesheet_List.Fields.TIMESHEETITEMNAME, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Item", width:=100)
            ' Uses the positional overload with no summary and left alignment; the pattern prints
            ' a two-digit day, the abbreviated month name and a four-digit year.
            gridSection.AddColumn(DAL.Silos.Timesheet_List.Fields.TIMESHEETDATE, RalnoRo.Reporting.Constants.ColumnType.Text, RalnoRo.Reporting.Constants.ColumnSummaryType.None, RalnoRo.Reporting.Constants.AlignmentH.Left, "Timesheet" & vbCrLf & "Date", "", Nothing, 100, Nothing, Nothing, "{0:dd MMM yyyy}")
            ' This is the only column given a Sum summary. The pattern keeps a group separator and
            ' exactly two decimals, so 1234.5 hours shows as "1,234.50" and 0.25 as "0.25" because
            ' the zero before the point is required.
            gridSection.AddColumn(DAL.Silos.Timesheet_List.Fields.TIMESHEETHOURS, RalnoRo.Reporting.Constants.ColumnType.Decimal, RalnoRo.Reporting.Constants.ColumnSummaryType.Sum, RalnoRo.Reporting.Constants.AlignmentH.Left, "Timesheet" & vbCrLf & "Hours", "", Nothing, 80, Nothing, Nothing, "{0:###,0.00}")
            gridSection.AddColumn(DAL.Silos.Timesheet_List.Fields.LOCALADDEDTEXT, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Added (Local Date/Time)", width:=90)
            gridSection.AddColumn(DAL.Silos.Timesheet_List.Fields.LOCALLASTUPDATEDTEXT, RalnoRo.Reporting.Constants.ColumnType.Text, headerText:="Last Updated (Local Date/Time)", width:=90)

            ' The grid is the only section added to the report.
            _report.AddSection(gridSection, RalnoRo.Reporting.Constants.SpacerType.Small)

        End Sub

#End Region ' Private Sub/Functions

    End Class ' Report
End Namespace
