' Builds a landscape A4 grid report of exchange-rate rows that were rejected during a CSV import.
' The constructor runs the invalid-import query once and throws if it fails. GenerateReport
' creates the report over that data and then calls ExchangeRateDate_InvalidImportGrid. That method
' reads the report's page type, so the report must exist first, and it adds one grid showing each
' bad row's position, values and error text.
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections

Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Reports.Framework
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Structures

Namespace Reports.ExchangeRateDate_InvalidImport.Excel

    Public Class Report
        Implements IReport

        Dim _report As RalnoRoReport
        Private ReadOnly _exchangeRateDate_InvalidImportCacheItem As CacheItem
        Dim _DocumentFileName As String = "Invalid Daily Exchange Rates Report"
        Public ReadOnly Property DocumentFileName As String Implements Interfaces.IReport.DocumentFileName
            Get
                Return _DocumentFileName
            End Get
        End Property

        ''' <summary>
        ''' The query takes no filters, so every instance reports the whole invalid-import result as
        ''' fetched at construction.
        ''' </summary>
        Public Sub New()
            _exchangeRateDate_InvalidImportCacheItem = RENNONOR.DataLayer.ExchangeRateDate_InvalidImport.Get()
            If Not _exchangeRateDate_InvalidImportCacheItem.Success Then
                Throw New CacheItemException(_exchangeRateDate_InvalidImportCacheItem, False, False)
            End If
        End Sub
        Public Function GenerateReport() As RalnoRoReport Implements Interfaces.IReport.GenerateReport

            'Create report
            _report = New RalnoRoReport(PageTypes.A4_Landscape, _exchangeRateDate_InvalidImportCacheItem.Data)

            'Add content
            ExchangeRateDate_InvalidImportGrid()

            Return _report

        End Function

        Private Sub ExchangeRateDate_InvalidImportGrid()

            Dim _gridSection As New GridSection(_report.PageType, _exchangeRateDate_InvalidImportCacheItem.Data, AbstractBorderType.Box, False, 8, False, Nothing, False, False, "Total")

            ' With f0, a row number of 12 shows as 12 with no decimal part.
            _gridSection.AddColumn(DAL.Silos.ExchangeRateDate_InvalidImport.Fields.ROWNO, ColumnType.Numeric, ColumnSummaryType.None, AlignmentH.Right, "CSV" & vbNewLine & "Row No", , , 60, , , "{0:f0}")
            _gridSection.AddColumn(DAL.Silos.ExchangeRateDate_InvalidImport.Fields.CURRENCYSERIESNAME, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "Currency Series Name", , , 120)
            _gridSection.AddColumn(DAL.Silos.ExchangeRateDate_InvalidImport.Fields.EXCHANGERATEDATE, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Center, "Date", , , 90, , , "{0:dd MMM yyyy}")
            ' The format gives four decimals with grouping, so 1.5 shows as 1.5000 and 12345.6 as
            ' 12,345.6000.
            _gridSection.AddColumn(DAL.Silos.ExchangeRateDate_InvalidImport.Fields.EXCHANGERATETOUSD, ColumnType.Numeric, ColumnSummaryType.None, AlignmentH.Right, "Exchange Rate" & vbNewLine & "(to US$ on MULTIPLY basis)", , , 90, , , "{0:###,0.0000}")
            ' No width argument is passed, so this column's width is left to the grid's default.
            _gridSection.AddColumn(DAL.Silos.ExchangeRateDate_InvalidImport.Fields.ERRORMESSAGE, ColumnType.TextBasic, ColumnSummaryType.None, AlignmentH.Left, "Error Message")
            _report.AddSection(_gridSection, SpacerType._0200_Points)
        End Sub

    End Class

End Namespace
