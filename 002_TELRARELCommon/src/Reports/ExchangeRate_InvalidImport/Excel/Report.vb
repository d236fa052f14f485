' Builds a landscape A4 grid report listing rows that failed an exchange-rate import, with one
' column per imported field plus the error message. The constructor fetches the data through the
' data layer and throws if the fetch did not succeed, so a report object only exists when its data
' is ready. GenerateReport then wraps that data in a RalnoRoReport and adds a single grid section
' describing the columns.
Imports RalnoRo
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections

Namespace Reports.ExchangeRate_InvalidImport.Excel

	Public Class Report
		Implements IReport

		Private _report As RalnoRoReport

		''' <summary>
		''' Holds the fetched rows; it is set once in the constructor and both the report and its
		''' grid section read its Data.
		''' </summary>
		Private ReadOnly _exchangeRate_InvalidImportCacheItem As TELRAREL.Common.DAL.Framework.CacheItem

		Public ReadOnly Property DocumentFileName As String = "Invalid Annual Exchange Rates Report" Implements IReport.DocumentFileName

		Public Sub New()
			_exchangeRate_InvalidImportCacheItem = Helpers.RENNONOR.DataLayer.ExchangeRate_InvalidImport.[Get]()
			' Failing here means callers get a CacheItemException at construction time, before
			' GenerateReport can run on missing data.
			If Not _exchangeRate_InvalidImportCacheItem.Success Then Throw New Structures.CacheItemException(_exchangeRate_InvalidImportCacheItem)
		End Sub


		Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
			' The report must be assigned before the grid is built, because
			' ExchangeRate_InvalidImportGrid reads _report.PageType and adds its section to
			' _report; each call makes a fresh report.
			_report = New RalnoRoReport(PageTypes.A4_Landscape, _exchangeRate_InvalidImportCacheItem.Data)
			ExchangeRate_InvalidImportGrid()
			Return _report
		End Function


		Private Sub ExchangeRate_InvalidImportGrid()
			Dim section As New GridSection(_report.PageType, _exchangeRate_InvalidImportCacheItem.Data)

			' The vbCrLf in a header splits it over two lines, and "{0:f0}" shows a number with no
			' decimals, so 12 prints as "12".
			section.AddColumn(DAL.Silos.ExchangeRate_InvalidImport.Fields.ROWNO, ColumnType.Number, , AlignmentH.Right, "Excel" & vbCrLf & "Row No", , , 60, , , "{0:f0}")
			section.AddColumn(DAL.Silos.ExchangeRate_InvalidImport.Fields.CURRENCYCODE, ColumnType.String, , AlignmentH.Left, "Currency Code", , , 90)
			section.AddColumn(DAL.Silos.ExchangeRate_InvalidImport.Fields.CALENDARYEAR, ColumnType.Number, , AlignmentH.Right, "Calendar" & vbCrLf & "Year", , , 60, , , "{0:f0}")
			' "{0:###,0.0000}" groups thousands and keeps four decimals, so 1234.5 prints as
			' "1,234.5000".
			section.AddColumn(DAL.Silos.ExchangeRate_InvalidImport.Fields.EXCHANGERATE, ColumnType.Number, , AlignmentH.Right, "Annual Average" & vbCrLf & "Exchange Rate", , , 90, , , "{0:###,0.0000}")
			section.AddColumn(DAL.Silos.ExchangeRate_InvalidImport.Fields.EXCHANGERATESOURCENAME, ColumnType.String, , AlignmentH.Left, "Annual Average" & vbCrLf & "Exchange Rate Source", , , 150)
			section.AddColumn(DAL.Silos.ExchangeRate_InvalidImport.Fields.TREASURYEXCHANGERATE, ColumnType.Number, , AlignmentH.Right, "Year End" & vbCrLf & "Exchange Rate", , , 90, , , "{0:###,0.0000}")
			section.AddColumn(DAL.Silos.ExchangeRate_InvalidImport.Fields.TREASURYEXCHANGERATESOURCENAME, ColumnType.String, , AlignmentH.Left, "Year End" & vbCrLf & "Exchange Rate Source", , , 150)
			section.AddColumn(DAL.Silos.ExchangeRate_InvalidImport.Fields.ERRORMESSAGE, ColumnType.String, , AlignmentH.Left, "Error Message")

			_report.AddSection(section)
		End Sub
	End Class

End Namespace
