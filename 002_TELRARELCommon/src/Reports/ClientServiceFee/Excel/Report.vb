' Produces a landscape A4 grid of client service fees from five optional filters. The constructor
' stores the filters, queries the client price list once and throws on failure. GenerateReport
' builds the report over the fetched table and then adds a single grid section of eighteen
' columns. Most of the fee figures arrive as preformatted text fields.
Imports RalnoRo.Reporting.Constants

Namespace Reports.ClientServiceFee.Excel

  Public Class Report : Implements RalnoRo.Reporting.Interfaces.IReport

    Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

    Public ReadOnly Property DocumentFileName As String = "Client Service Fees Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

    ''' <summary>
    ''' Each filter is nullable, and the values are read only by the query in the constructor.
    ''' </summary>
    Private ReadOnly _calendarYear As Integer?
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _projectTypeID As Integer?
    Private ReadOnly _taxContactUID As Integer?
    Private ReadOnly _officeID As Integer?

    Private ReadOnly _clientPrice_ListCacheItem As DAL.Framework.CacheItem

    Public Sub New(ByVal CalendarYear As Integer?, ByVal ClientID As Integer?, ByVal ProjectTypeID As Integer?, ByVal TaxContactUID As Integer?, ByVal OfficeID As Integer?)

      _calendarYear = CalendarYear
      _clientID = ClientID
      _projectTypeID = ProjectTypeID
      _taxContactUID = TaxContactUID
      _officeID = OfficeID

      ' The filters go to Get in that method's own order, with a fixed False in the third slot.
      ' Only the stored fields vary between calls.
      _clientPrice_ListCacheItem = Helpers.RENNONOR.DataLayer.ClientPrice_List.Get(_calendarYear, _clientID, False, _officeID, _projectTypeID, _taxContactUID)

      ' A failed query stops construction, so GenerateReport only ever runs against successful
      ' data.
      If Not _clientPrice_ListCacheItem.Success Then Throw New Structures.CacheItemException(_clientPrice_ListCacheItem)

    End Sub

    Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

      ' Each call creates a new report in _report, and this must happen before the grid builder
      ' runs because that builder reads _report.PageType.
      _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _clientPrice_ListCacheItem.Data)

      ClientPrice_ListGrid()

      Return _report

    End Function

    Private Sub ClientPrice_ListGrid()

      ' Unlike the extension dates report, this grid passes a "Total" label and a True flag in
      ' later positional slots. The other leading arguments match that report.
      Dim grid As RalnoRo.Reporting.Sections.GridSection = New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _clientPrice_ListCacheItem.Data, AbstractBorderType.None, False, 8,,,,, "Total",,,, True)

      ' vbCrLf splits each header over two lines. This year column uses f0, so it prints without
      ' decimals, and it is left aligned while the other numeric columns are right aligned.
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.CALENDARYEAR, ColumnType.Numeric, , AlignmentH.Left, "Engagement" & vbCrLf & "Year",,, 60,,,"{0:f0}",,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.CLIENTREF, , , , "Client ID",,, 90,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.CLIENTNAME, , , , "Client",,, 150,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.PROJECTTYPECODE, , , , "Project Type",,, 90,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.TAXCONTACTUSERDISPLAYNAME, , , , "Tax Contact",,, 150,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.OFFICENAME, , , , "Office",,, 90,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.PROJECTCOMPLEXITYNAME, , , , "Expected" & vbCrLf & "Complexity",,, 90,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.TAXYEARTEXT, , , , "Tax Year",,, 90,,,,,,,,,,,)
      ' The n0 format adds group separators and rounds to a whole number, so 1234.6 shows as 1,235
      ' under an English culture.
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.FORMQTY, ColumnType.Numeric, , AlignmentH.Right, "Expected" & vbCrLf & "Form Qty",,, 60,,,"{0:n0}",,,,,,,,)
      ' The fee columns bind to text fields and carry no format string, so they show exactly as
      ' the data layer supplies them and are only right aligned.
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.PREVYEARCLIENTPRICETEXT, , , AlignmentH.Right, "Previous Year" & vbCrLf & "Project Fee",,, 90,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.PREVYEARCLIENTFULLPRICETEXT, , , AlignmentH.Right, "Previous Year" & vbCrLf & "Total Fee",,, 90,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.STANDARDPRICETEXT, , , AlignmentH.Right, "Standard" & vbCrLf & "Project Fee",,, 90,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.STANDARDFULLPRICETEXT, , , AlignmentH.Right, "Total" & vbCrLf & "Standard Fee",,, 90,,,,,,,,,,,)
      ' The p1 format multiplies by 100 and keeps one decimal, so 0.125 shows as about 12.5%; the
      ' exact spacing and symbol depend on culture.
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.CLIENTPRICEPERCENT, ColumnType.Numeric, , AlignmentH.Right, "Client Fee" & vbCrLf & "Discount %",,, 90,,,"{0:p1}",,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.CLIENTPRICETEXT, , , AlignmentH.Right, "Client" & vbCrLf & "Project Fee",,, 90,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.ITEMQTY, ColumnType.Numeric, , AlignmentH.Right, "Qty",,, 60,,,"{0:n0}",,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.CLIENTFULLPRICETEXT, , , AlignmentH.Right, "Total" & vbCrLf & "Client Fee",,, 90,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientPrice_List.Fields.ENGAGEMENTLETTERSTATUSNAME, , , , "Status",,, 90,,,,,,,,,,,)

      ' Columns appear in the order they were added, and a one-line spacer follows the grid.
      _report.AddSection(grid, RalnoRo.Reporting.Constants.SpacerType.OneLine)

    End Sub

  End Class

End Namespace
