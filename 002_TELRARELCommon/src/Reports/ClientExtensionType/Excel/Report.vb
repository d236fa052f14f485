' Builds a one-grid, landscape A4 report of client extension dates from a filtered list fetched
' through the data layer. The constructor stores seven optional filters, runs the query at once
' and throws if it fails, so a constructed report always holds successful data. GenerateReport
' then creates the report over that data and calls the grid builder, which adds nine columns as a
' single section.
Imports RalnoRo.Reporting.Constants

Namespace Reports.ClientExtensionType.Excel

  Public Class Report : Implements RalnoRo.Reporting.Interfaces.IReport

    Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

    Public ReadOnly Property DocumentFileName As String = "Client Extension Dates Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

    ''' <summary>
    ''' Each filter is nullable, and the values are read only by the query in the constructor.
    ''' </summary>
    Private ReadOnly _clientID As Integer?
    Private ReadOnly _taxYear As Integer?
    Private ReadOnly _taxAuthorityID As Integer?
    Private ReadOnly _extensionTypeID As Integer?
    Private ReadOnly _taxContactUID As Integer?
    Private ReadOnly _adminUID As Integer?
    Private ReadOnly _extensionStatusID As Integer?

    Private ReadOnly _clientExtensionType_ListCacheItem As DAL.Framework.CacheItem

    Public Sub New(ByVal ClientID As Integer?, ByVal TaxYear As Integer?, ByVal TaxAuthorityID As Integer?, ByVal ExtensionTypeID As Integer?, ByVal TaxContactUID As Integer?, ByVal AdminUID As Integer?, ByVal ExtensionStatusID As Integer?)

      _clientID = ClientID
      _taxYear = TaxYear
      _taxAuthorityID = TaxAuthorityID
      _extensionTypeID = ExtensionTypeID
      _taxContactUID = TaxContactUID
      _adminUID = AdminUID
      _extensionStatusID = ExtensionStatusID

      ' The arguments follow Get's own order, not the constructor's: status, type, authority,
      ' year, admin, contact, then client. A change to either list must be matched by name, not by
      ' position.
      _clientExtensionType_ListCacheItem = Helpers.RENNONOR.DataLayer.ClientExtensionType_List.Get(_extensionStatusID, _extensionTypeID, _taxAuthorityID, _taxYear, _adminUID, _taxContactUID, _clientID)

      ' Because the check runs in New, callers see a CacheItemException when they create the
      ' object, not later from GenerateReport.
      If Not _clientExtensionType_ListCacheItem.Success Then Throw New Structures.CacheItemException(_clientExtensionType_ListCacheItem)

    End Sub

    Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport

      ' Each call creates a new report and replaces any earlier one in _report. The report must
      ' exist before the grid builder runs, because that builder reads _report.PageType.
      _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(RalnoRo.Reporting.Constants.PageTypes.A4_Landscape, _clientExtensionType_ListCacheItem.Data)

      ClientExtensionType_ListGrid()

      Return _report

    End Function

    Private Sub ClientExtensionType_ListGrid()

      ' The grid reads its rows from the same data table the report was built on.
      Dim grid As RalnoRo.Reporting.Sections.GridSection = New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _clientExtensionType_ListCacheItem.Data, AbstractBorderType.None, False, 8)

      grid.AddColumn(DAL.Silos.ClientExtensionType_List.Fields.CLIENTREF, , , , "Client ID",,, 90,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientExtensionType_List.Fields.CLIENTNAME, , , , "Client",,, 180,,,,,,,,,,,)
      ' The f0 format prints the numeric year with no decimal places.
      grid.AddColumn(DAL.Silos.ClientExtensionType_List.Fields.TAXYEAR, ColumnType.Numeric, , AlignmentH.Right, "Tax Year",,, 60,,,"{0:f0}",,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientExtensionType_List.Fields.TAXAUTHORITYNAME, , , , "Tax Authority",,, 120,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientExtensionType_List.Fields.EXTENSIONTYPENAME, , , , "Extension Type",,, 140,,,,,,,,,,,)
      ' Dates show as a two-digit day, an abbreviated month name and a four-digit year, centred in
      ' the column.
      grid.AddColumn(DAL.Silos.ClientExtensionType_List.Fields.EXTENSIONDATE, , , AlignmentH.Center, "Extension Date",,, 90,,,"{0:dd MMM yyyy}",,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientExtensionType_List.Fields.EXTENSIONSTATUSNAME, , , , "Extension Status",,, 90,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientExtensionType_List.Fields.ADDEDTEXT, , , , "Added By",,, 140,,,,,,,,,,,)
      grid.AddColumn(DAL.Silos.ClientExtensionType_List.Fields.LASTUPDATEDTEXT, , , , "Last Updated By",,, 140,,,,,,,,,,,)

      ' Columns appear left to right in the order they were added, and a one-line spacer follows
      ' the section.
      _report.AddSection(grid, RalnoRo.Reporting.Constants.SpacerType.OneLine)

    End Sub

  End Class

End Namespace
