' Produces a portrait grid report of pending proforma tax returns, filtered by tax year, office,
' client status, tax contact and search text. The constructor keeps the filters and fetches the
' list straight away, throwing CacheItemException if the fetch does not succeed. GenerateReport
' builds the report over that list and then calls TaxReturn_ProformaPendingListGrid. That helper
' depends on _report already existing, both for its page type and to receive the seven-column
' grid.
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports RalnoRo.Reporting.Rendering
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL
Namespace Reports.TaxReturn_PendingProforma.Excel
Public Class Report
  Implements RalnoRo.Reporting.Interfaces.IReport

  Private _report As RalnoRoReport
  Private ReadOnly _taxYear As Integer?
  Private ReadOnly _officeID As Integer?
  Private ReadOnly _clientStatusID As Integer?
  Private ReadOnly _taxContactUID As Integer?
  Private ReadOnly _dBSearchText As String
  Private ReadOnly _taxReturn_ProformaPendingListCacheItem As CacheItem

  Public ReadOnly Property DocumentFileName As String = "Pending Proforma TDOs Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

  Public Sub New(TaxYear As Integer?, OfficeID As Integer?, ClientStatusID As Integer?, TaxContactUID As Integer?, DBSearchText As String)

    _taxYear = TaxYear
    _officeID = OfficeID
    _clientStatusID = ClientStatusID
    _taxContactUID = TaxContactUID
    _dBSearchText = DBSearchText
    ' The office ID is passed last here although it is second in the constructor; the order
    ' follows Get's parameter list, so both must stay in step.
    _taxReturn_ProformaPendingListCacheItem = RENNONOR.DataLayer.TaxReturn_ProformaPendingList.Get(_taxYear, _clientStatusID, _taxContactUID, _dBSearchText, _officeID)
    ' Throwing in the constructor means GenerateReport only ever works with data from a successful
    ' fetch.
    If Not _taxReturn_ProformaPendingListCacheItem.Success Then Throw New Structures.CacheItemException(_taxReturn_ProformaPendingListCacheItem)

  End Sub

  Public Function GenerateReport() As RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

    _report = New RalnoRoReport(PageTypes.A4_Portrait, _taxReturn_ProformaPendingListCacheItem.Data)
    TaxReturn_ProformaPendingListGrid()

    Return _report
  End Function

  Private Sub TaxReturn_ProformaPendingListGrid()
    With New GridSection(_report.PageType, _taxReturn_ProformaPendingListCacheItem.Data, repeatColumnHeaderRows:=8)
      ' Typed as a right-aligned number and formatted with {0:f0}, so it shows no decimals; for
      ' example, 1234.6 would display as 1235.
      .AddColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.TAXYEAR, ColumnType.Number, ColumnSummaryType.None, AlignmentH.Right, headingName:="Tax Year", columnWidth:=70, columnFormat:="{0:f0}")
      .AddColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.OFFICENAME, columnWidth:=100, headingName:="Client Office")
      .AddColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.CLIENTREF, columnWidth:=110, headingName:="Client ID")
      ' No width is passed for this column or the email column, so GridSection uses whatever width
      ' it applies when none is given.
      .AddColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.DISPLAYNAME, headingName:="Client Name")
      .AddColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.EMAILADDRESS, headingName:="Email Address")
      .AddColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.CLIENTSTATUSNAME, columnWidth:=120, headingName:="Client Status")
      ' The custom format shows day, abbreviated month name, four-digit year and 24-hour time,
      ' centred in the cell.
      .AddColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.ADDEDDATETIME, alignment:=AlignmentH.Center, columnWidth:=120, columnFormat:="{0:dd MMM yyyy HH:mm}", headingName:="Added Date/Time")
      _report.AddSection(.Self)
    End With
  End Sub
End Class
End Namespace
