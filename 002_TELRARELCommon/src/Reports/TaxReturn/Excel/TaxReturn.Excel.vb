' Produces a landscape listing of tax returns, one row per return, filtered by up to seven
' optional criteria. The constructor stores the filters, fetches the matching rows at once through
' the RENNONOR data layer, and throws if the fetch failed. GenerateReport builds an A4 landscape
' report over the fetched data. The grid builder then lays out twelve columns, none of them
' summarised, and appends the grid to that report. The grid builder must only run after
' GenerateReport has set the report it reads and writes.
Imports RalnoRo.Reporting.Constants
Imports TELRAREL.Common.DAL.Silos

Namespace Reports.TaxReturn.Excel

    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

        ''' <summary>
        ''' Every filter is nullable, and Nothing is passed unchanged to the data layer, which
        ''' decides how an absent filter is treated.
        ''' </summary>
        Private ReadOnly _filterTaxReturnStatusID As Integer?
        Private ReadOnly _clientID As Integer?
        Private ReadOnly _taxYear As Integer?
        Private ReadOnly _taxReturnTypeID As Integer?
        Private ReadOnly _officeID As Integer?
        Private ReadOnly _frontLoaderUID As Integer?
        Private ReadOnly _salesPersonUID As Integer?
        ''' <summary>
        ''' Holds the fetched rows; both the report and the grid are bound to its Data.
        ''' </summary>
        Private ReadOnly _taxReturn_ListCacheItem As DAL.Framework.CacheItem

        ''' <summary>
        ''' Fixed name, independent of the filters chosen.
        ''' </summary>
        Public ReadOnly Property DocumentFileName As String = "TDO Submissions Report" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

        Public Sub New(ByVal FilterTaxReturnStatusID As Integer?,
                       ByVal ClientID As Integer?,
                       ByVal TaxYear As Integer?,
                       ByVal TaxReturnTypeID As Integer?,
                       ByVal OfficeID As Integer?,
                       ByVal FrontLoaderUID As Integer?,
                       ByVal SalesPersonUID As Integer?)

            _filterTaxReturnStatusID = FilterTaxReturnStatusID
            _clientID = ClientID
            _taxYear = TaxYear
            _taxReturnTypeID = TaxReturnTypeID
            _officeID = OfficeID
            _frontLoaderUID = FrontLoaderUID
            _salesPersonUID = SalesPersonUID

            ' The arguments go to Get in a different order from the constructor's parameters. All
            ' seven are Integer?, so swapping two would still compile and would silently filter on
            ' the wrong field.
            _taxReturn_ListCacheItem = Helpers.RENNONOR.DataLayer.TaxReturn_List.Get(_taxYear, _clientID, _frontLoaderUID, _taxReturnTypeID, _filterTaxReturnStatusID, _salesPersonUID, _officeID)

            ' Construction fails here rather than leaving an object whose report would be built
            ' from a failed fetch.
            If Not _taxReturn_ListCacheItem.Success Then
                Throw New Structures.CacheItemException(_taxReturn_ListCacheItem, False, False)
            End If
        End Sub

        Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
            ' The landscape page gives the twelve columns more width. Each call builds a fresh
            ' report and overwrites the previous one.
            _report = New RalnoRo.Reporting.Rendering.RalnoRoReport(PageTypes.A4_Landscape, _taxReturn_ListCacheItem.Data)

            TaxReturn_ListGrid()

            Return _report
        End Function

        Private Sub TaxReturn_ListGrid()

            ' 'Total' is the summary-row label, but every column below uses
            ' ColumnSummaryType.None, including the file count.
            Dim grid = New RalnoRo.Reporting.Sections.GridSection(_report.PageType, _taxReturn_ListCacheItem.Data,
                                                                      AbstractBorderType.All,
                                                                      handleSorting:=False,
                                                                      fontSize:=8,
                                                                      SummaryLabel:="Total")

            ' '{0:f0}' prints the number with no decimals and no group separator, so 1234 shows as
            ' 1234 where n0 would show 1,234.
            grid.AddColumn(TaxReturn_List.Fields.TAXYEAR, ColumnType.Integer, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="Tax Year",
                           dataFormatString:="{0:f0}",
                           width:=ReportDefaultWidths.InBatch)

            ' The header differs from the field name: this column shows the full return-type name.
            grid.AddColumn(TaxReturn_List.Fields.TAXRETURNTYPEFULLNAME, ColumnType.String, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Left,
                           headerText:="TDO Version",
                           width:=ReportDefaultWidths.ATO_ID)

            grid.AddColumn(TaxReturn_List.Fields.DISPLAYNAME, ColumnType.String, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Left,
                           headerText:="Full Name",
                           width:=UniversalDefaultWidths.PersonName)

            ' Shows the client reference field under the 'Client ID' heading, sized with the
            ' date-time width.
            grid.AddColumn(TaxReturn_List.Fields.CLIENTREF, ColumnType.String, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Left,
                           headerText:="Client ID",
                           width:=ReportDefaultWidths.DateTime)

            grid.AddColumn(TaxReturn_List.Fields.EMAILADDRESS, ColumnType.String, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Left,
                           headerText:="Email Address",
                           width:=UniversalDefaultWidths.Email)

            ' Unlike the count columns in the pipeline reports, this count is not itemised, so it
            ' contributes nothing to a total row.
            grid.AddColumn(TaxReturn_List.Fields.TAXRETURNFILECOUNT, ColumnType.Integer, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Centre,
                           headerText:="No of" & Chr(13) & Chr(10) & "Files",
                           dataFormatString:="{0:n0}",
                           width:=ReportDefaultWidths.InBatch)

            ' Boolean column, right-aligned and sized with the yes/no width.
            grid.AddColumn(TaxReturn_List.Fields.HASPROFORMADATA, ColumnType.Boolean, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Right,
                           headerText:="Used" & Chr(13) & Chr(10) & "Proforma?",
                           width:=UniversalDefaultWidths.YesNo)

            ' The format gives a two-digit day, an abbreviated month name and a four-digit year.
            ' The next column adds hours and minutes on a 24-hour clock.
            grid.AddColumn(TaxReturn_List.Fields.STARTEDDATE, ColumnType.String, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Right,
                           headerText:="Started Date",
                           dataFormatString:="{0:dd MMM yyyy}",
                           width:=ReportDefaultWidths.DateTime)

            grid.AddColumn(TaxReturn_List.Fields.CONFIRMEDDATETIME, ColumnType.String, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Right,
                           headerText:="Submitted Date/Time",
                           dataFormatString:="{0:dd MMM yyyy HH:mm}",
                           width:=ReportDefaultWidths.CreatedOn)

            grid.AddColumn(TaxReturn_List.Fields.OFFICENAME, ColumnType.String, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Left,
                           headerText:="Office",
                           width:=UniversalDefaultWidths.Office)

            ' The front-loader display name uses the project width rather than the person-name
            ' width used for the full name.
            grid.AddColumn(TaxReturn_List.Fields.FRONTLOADERUSERDISPLAYNAME, ColumnType.String, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Left,
                           headerText:="Frontloader",
                           width:=UniversalDefaultWidths.Project)

            grid.AddColumn(TaxReturn_List.Fields.TAXRETURNSTATUSNAME, ColumnType.String, ColumnSummaryType.None,
                           alignmentH:=AlignmentH.Left,
                           headerText:="Status",
                           width:=ReportDefaultWidths.TaxReturnStatus)

            ' Adds the grid as the report's only section, followed by a new-line spacer.
            _report.AddSection(grid, SpacerType.NewLine)

        End Sub

    End Class

End Namespace
