' Builds an A4 portrait report of standard fees by year, project type, complexity and currency.
' The constructor loads the rows for the optional filters and throws CacheItemException on
' failure. GenerateReport then wraps that data in a new RalnoRoReport and adds one five-column
' grid.
Imports RalnoRo.Reporting
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Namespace Reports.ProjectPrice.Excel
    Public Class Report
        Implements RalnoRo.Reporting.Interfaces.IReport

#Region " Parameters "

        Private _report As RalnoRo.Reporting.Rendering.RalnoRoReport

        ' Parameters
        Private ReadOnly _calendarYear As Integer?
        ''' <summary>
        ''' Nullable filters; each is passed to the data layer as given, including Nothing.
        ''' </summary>
        Private ReadOnly _projectTypeID As Integer?
        Private ReadOnly _projectComplexityID As Integer?
        Private ReadOnly _currencyID As Integer?

        ' Cache Items
        Private ReadOnly _projectPriceCacheItem As CacheItem

#End Region

#Region " Public Properties "

        Public ReadOnly Property DocumentFileName As String = "Standard Fees Report" Implements Interfaces.IReport.DocumentFileName

#End Region

#Region " Constructors "

        Public Sub New(CalendarYear As Integer?, ProjectTypeID As Integer?, ProjectComplexityID As Integer?, CurrencyID As Integer?)
            _calendarYear = CalendarYear
            _projectTypeID = ProjectTypeID
            _projectComplexityID = ProjectComplexityID
            _currencyID = CurrencyID
            ' The arguments are positional and in a different order from the constructor, with
            ' currency before complexity and type, followed by a trailing False. Swapping any of
            ' them would filter on the wrong field.
            _projectPriceCacheItem = RENNONOR.DataLayer.ProjectPrice.Get(_calendarYear, _currencyID, _projectComplexityID, _projectTypeID, False)
            ' Fails construction so a report is never generated from an unsuccessful load.
            If Not _projectPriceCacheItem.Success Then Throw New CacheItemException(_projectPriceCacheItem)
        End Sub

#End Region

#Region " Public Methods "

        Public Function GenerateReport() As RalnoRoReport Implements Interfaces.IReport.GenerateReport
            ' A new report is built on every call, so _report is already set when ProjectPriceGrid
            ' reads its PageType.
            _report = New RalnoRoReport(PageTypes.A4_Portrait, _projectPriceCacheItem.Data)

            ' Add sections.
            ProjectPriceGrid()

            Return _report
        End Function

#End Region

#Region " Report Builder "

        Private Sub ProjectPriceGrid()
            ' "Total" is passed as in the other grid, but every column below uses
            ' ColumnSummaryType.None.
            Dim projectPriceGrid As New Sections.GridSection(_report.PageType, _projectPriceCacheItem.Data, AbstractBorderType.BoxAll, False, 8, False, Nothing, False, False, "Total")

            ' Add columns.
            projectPriceGrid.AddColumn(Silos.ProjectPrice.Fields.CALENDARYEAR, ColumnType.Integer, ColumnSummaryType.None, AlignmentH.Left, header:="Engagement" & vbNewLine & "Year", fieldWidth:=90, fieldFormat:="{0:f0}")
            projectPriceGrid.AddColumn(Silos.ProjectPrice.Fields.PROJECTTYPECODE, ColumnType.TextNoCtrl, ColumnSummaryType.None, AlignmentH.Left, "Project Type")
            projectPriceGrid.AddColumn(Silos.ProjectPrice.Fields.PROJECTCOMPLEXITYNAME, ColumnType.TextNoCtrl, ColumnSummaryType.None, AlignmentH.Left, "Complexity")
            projectPriceGrid.AddColumn(Silos.ProjectPrice.Fields.CURRENCYCODE, ColumnType.TextNoCtrl, ColumnSummaryType.None, AlignmentH.Left, "Currency", fieldWidth:=90)
            ' Rows can carry different currencies, as the Currency column shows, so the fee column
            ' has no sum. {0:###,0.00} shows 1500 as 1,500.00.
            projectPriceGrid.AddColumn(Silos.ProjectPrice.Fields.STANDARDPRICE, ColumnType.Decimal2, ColumnSummaryType.None, AlignmentH.Right, header:="Standard Fee", fieldWidth:=90, fieldFormat:="{0:###,0.00}")

            ' Add the section to the report.
            _report.AddSection(projectPriceGrid)
        End Sub

#End Region

    End Class
End Namespace
