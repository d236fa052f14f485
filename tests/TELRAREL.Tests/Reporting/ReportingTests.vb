Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Sections
Imports Xunit

Namespace Reporting

  ''' <summary>
  ''' A report assembled the way the Excel report templates build theirs (ClientServiceFee,
  ''' ToDoList): a header, a text block and a grid with formatted and summed columns.
  ''' </summary>
  Friend Class FeeReport
    Implements RalnoRo.Reporting.Interfaces.IReport

    ''' <summary>
    ''' One table feeds both the report and its grid, so the grid's columns must match the columns
    ''' added here.
    ''' </summary>
    Private ReadOnly _data As DataTable
    ''' <summary>
    ''' The colon is not kept in file names: the PDF and XLSX tests expect "Client Service Fees_
    ''' 2026".
    ''' </summary>
    Public ReadOnly Property DocumentFileName As String = "Client Service Fees: 2026" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

    ''' <summary>
    ''' For n rows, FORMQTY runs 1001 to 1000+n and ISURGENT is True for even i; with n = 3 the sum
    ''' is 1001+1002+1003 = 3006.
    ''' </summary>
    Public Sub New(rows As Integer)
      _data = New DataTable
      _data.Columns.Add("CLIENTNAME", GetType(String))
      _data.Columns.Add("EXTENSIONDATE", GetType(Date))
      _data.Columns.Add("FORMQTY", GetType(Decimal))
      _data.Columns.Add("DISCOUNT", GetType(Decimal))
      _data.Columns.Add("ISURGENT", GetType(Boolean))
      For i = 1 To rows
        _data.Rows.Add($"Client {i}", New Date(2026, 4, 15), 1000D + i, 0.125D, i Mod 2 = 0)
      Next
      ' The trailing row has a name but no other values, so it exercises empty cells: Count
      ' includes it, Sum skips it, and in Excel it leaves blank cells.
      _data.Rows.Add("No date", DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value)
    End Sub

    Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
      Dim report As New RalnoRo.Reporting.Rendering.RalnoRoReport(PageTypes.A4_Landscape, _data)
      report.AddHeaderSection(New RalnoRo.Reporting.Models.HeaderProperties With {.TitleText = "Client Service Fees"})
      report.AddTextSection("Fees by client", , , , True, , 10, Color.Black, Color.LightGray, True)
      ' "Total" is the summary label; the grid test shows it lands in the second column, the first
      ' one without a summary of its own.
      Dim grid As New GridSection(report.PageType, _data, AbstractBorderType.None, False, 8,,,,, "Total",,,, True)
      grid.AddColumn("CLIENTNAME", , ColumnSummaryType.Count, , "Client",,, 150,,,,,,,,,,,)
      grid.AddColumn("EXTENSIONDATE", , , AlignmentH.Center, "Extension Date",,, 90,,,"{0:dd MMM yyyy}",,,,,,,,)
      grid.AddColumn("FORMQTY", ColumnType.Numeric, ColumnSummaryType.Sum, AlignmentH.Right, "Form Qty",,, 60,,,"{0:n0}",,,,,,,,)
      ' No width is given here, and ColumnWidths(1000) reports 90 for this column; its "{0:p1}"
      ' format becomes "0.0%" in Excel.
      grid.AddColumn("DISCOUNT", ColumnType.Numeric, columnFormat:="{0:p1}", headingName:="Discount %")
      grid.AddColumn("ISURGENT", ColumnType.Boolean, alignment:=AlignmentH.Center, headerText:="Urgent?", width:=60)
      report.AddSection(grid, SpacerType.OneLine)
      Return report
    End Function

  End Class

  ''' <summary>One line of text followed by more blank space than a page holds.</summary>
  Friend Class SpacedReport
    Implements RalnoRo.Reporting.Interfaces.IReport

    Public ReadOnly Property DocumentFileName As String = "Spaced" Implements RalnoRo.Reporting.Interfaces.IReport.DocumentFileName

    ''' <summary>
    ''' One line followed by 100 spacers; the PDF test expects a single page, so spacing that runs
    ''' past the page end must not open a new one.
    ''' </summary>
    Public Function GenerateReport() As RalnoRo.Reporting.Rendering.RalnoRoReport Implements RalnoRo.Reporting.Interfaces.IReport.GenerateReport
      Dim report As New RalnoRo.Reporting.Rendering.RalnoRoReport(PageTypes.A4_Portrait)
      report.AddTextSection("Only line")
      For i = 1 To 100
        report.AddVerticalSpacerSection()
      Next
      Return report
    End Function

  End Class

  Public Class ReportingTests

    <Fact>
    Public Sub ColumnFormats_FollowTheTemplatesFormatStrings()
      ' Boolean-like values follow the column type: YesNo and Boolean give Yes/No, with 0 read as
      ' No, while TrueFalse gives True/False.
      Assert.Equal("Yes", ValueFormatter.FormatValue(True, Nothing, ColumnType.YesNo))
      Assert.Equal("No", ValueFormatter.FormatValue(0, Nothing, ColumnType.Boolean))
      Assert.Equal("False", ValueFormatter.FormatValue(False, Nothing, ColumnType.TrueFalse))
      ' A DBNull value formats as an empty string, whatever the format string is.
      Assert.Equal("", ValueFormatter.FormatValue(DBNull.Value, "{0:n0}"))
      ' With no format, a date shows as "dd MMM yyyy", and the time is appended only when it is
      ' not midnight.
      Assert.Equal("15 Apr 2026", ValueFormatter.FormatValue(New Date(2026, 4, 15)))
      Assert.Equal("15 Apr 2026 09:05", ValueFormatter.FormatValue(New Date(2026, 4, 15, 9, 5, 0)))
      ' 1234.6 with "{0:n0}" rounds to 1235; the expected text comes from String.Format so the
      ' group separator matches the current culture.
      Assert.Equal(String.Format("{0:n0}", 1235), ValueFormatter.FormatValue(1234.6D, "{0:n0}"))
      Assert.Equal(String.Format("{0:###,0.00}", 1234.5D), ValueFormatter.FormatText("1234.5", "{0:###,0.00}"))
      ' Text that does not parse as a number is returned unchanged.
      Assert.Equal("not a number", ValueFormatter.FormatText("not a number", "{0:###,0.00}"))
    End Sub

    <Fact>
    Public Sub ExcelFormats_ComeFromDotNetFormats()
      ' .NET standard and custom formats are mapped to Excel number formats: n0 to "#,##0", f0 to
      ' "0", p1 to "0.0%"; custom patterns pass through unchanged.
      Assert.Equal("#,##0", ValueFormatter.ToExcelFormat("{0:n0}"))
      Assert.Equal("0", ValueFormatter.ToExcelFormat("{0:f0}"))
      Assert.Equal("0.0%", ValueFormatter.ToExcelFormat("{0:p1}"))
      Assert.Equal("###,0.00", ValueFormatter.ToExcelFormat("{0:###,0.00}"))
      ' Month and hour letters are lowered for Excel: MMM to mmm and HH to hh.
      Assert.Equal("dd mmm yyyy hh:mm", ValueFormatter.ToExcelFormat("{0:dd MMM yyyy HH:mm}"))
      Assert.Null(ValueFormatter.ToExcelFormat(Nothing))
    End Sub

    <Fact>
    Public Sub Grid_SummaryRowAndColumnWidths()
      Dim report = New FeeReport(3).GenerateReport()
      ' The grid is the last section the report adds, after the header and text.
      Dim grid = CType(report.Sections.Last(), GridSection)
      ' Count counts the filled cells, Sum skips the empty ones, the label goes to the first
      ' column without a summary of its own.
      Assert.Equal(4, grid.Summary(grid.Columns(0)))
      Assert.Equal(3006D, grid.Summary(grid.Columns(2)))
      Assert.Equal("Total", grid.SummaryTexts()(1))
      ' Columns wider than the space are scaled down together.
      Dim widths = grid.ColumnWidths(230)
      ' The set widths are 150+90+60+90+60 = 450, more than 230, so each is scaled by 230/450 and
      ' the sum meets 230 to three places.
      Assert.Equal(230, widths.Sum(), 3)
      ' Scaling keeps proportions: the first to last column stays 150/60 = 2.5.
      Assert.Equal(widths(0) / widths(4), 150 / 60, 3)
      ' When the widths fit, they come back as set.
      Assert.Equal(New Double() {150, 90, 60, 90, 60}, grid.ColumnWidths(1000))
    End Sub

    <Fact>
    Public Sub Pdf_ShowsRowsOverPagesWithRepeatedCaptions()
      Dim helper As New RalnoRo.Reporting.Helpers.ReportHelper(New FeeReport(80))
      ' A unique temp folder keeps the saved file apart from other runs; it is deleted at the end.
      Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
      IO.Directory.CreateDirectory(folder)
      Assert.True(helper.SaveAsPDF(folder), helper.ErrorMessage)
      Dim file = IO.Path.Combine(folder, "Client Service Fees_ 2026.pdf")
      Using pdf = UglyToad.PdfPig.PdfDocument.Open(file)
        ' 80 client rows plus the empty row are more than one A4 landscape page holds at size 8.
        Assert.True(pdf.NumberOfPages > 1)
        Dim first = pdf.GetPage(1).Text
        Dim last = pdf.GetPage(pdf.NumberOfPages).Text
        Assert.Contains("Client Service Fees", first)
        Assert.Contains("Client 1", first)
        Assert.Contains("15 Apr 2026", first)
        ' The column captions repeat on the last page, and the summary and the Yes of an even,
        ' urgent client land there too.
        Assert.Contains("Extension Date", last)
        Assert.Contains("Client 80", last)
        Assert.Contains("Total", last)
        Assert.Contains("Yes", last)
      End Using
      IO.Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub Xlsx_CellsHoldValuesWithTheirFormats()
      Dim helper As New RalnoRo.Reporting.Helpers.ReportHelper(New FeeReport(2))
      ' The title and subtitle passed here fill A1 and A2.
      Using workbook As New ClosedXML.Excel.XLWorkbook(New IO.MemoryStream(helper.RenderAsXLSX("Fees", "2026")))
        Dim sheet = workbook.Worksheet(1)
        Assert.Equal("Fees", sheet.Cell(1, 1).GetString())
        Assert.Equal("2026", sheet.Cell(2, 1).GetString())
        ' Row 4: the text section; row 5: column captions; rows 6-8: data; row 9: summary.
        Assert.Equal("Fees by client", sheet.Cell(4, 1).GetString())
        Assert.Equal("Form Qty", sheet.Cell(5, 3).GetString())
        Assert.Equal(New Date(2026, 4, 15), sheet.Cell(6, 2).GetDateTime())
        Assert.Equal("dd mmm yyyy", sheet.Cell(6, 2).Style.NumberFormat.Format)
        ' Client 1's FORMQTY is 1000 + 1 = 1001, stored as a number rather than text.
        Assert.Equal(1001.0, sheet.Cell(6, 3).GetDouble())
        Assert.Equal("0.0%", sheet.Cell(6, 4).Style.NumberFormat.Format)
        ' Row 7 is Client 2; i = 2 is even, so it is urgent.
        Assert.Equal("Yes", sheet.Cell(7, 5).GetString())
        Assert.True(sheet.Cell(8, 3).IsEmpty())
        ' The count is 3: two clients plus the row holding only a name.
        Assert.Equal(3, sheet.Cell(9, 1).GetDouble())
        Assert.Equal("Total", sheet.Cell(9, 2).GetString())
        ' The sum is 1001 + 1002 = 2003; the empty row adds nothing.
        Assert.Equal(2003.0, sheet.Cell(9, 3).GetDouble())
      End Using
    End Sub

    <Fact>
    Public Sub OpenAsExcel_WritesTheFileEvenWithoutAHandler()
      Dim helper As New RalnoRo.Reporting.Helpers.ReportHelper(New FeeReport(1))
      ' Passing Nothing for both arguments must still write the file and return True.
      Assert.True(helper.OpenAsExcel(Nothing, Nothing), helper.ErrorMessage)
      Assert.Equal("Client Service Fees_ 2026.xlsx", helper.SafeDocumentName("xlsx"))
    End Sub

    <Fact>
    Public Sub BlankSpaceThatDoesNotFit_StartsNoPage()
      Using pdf = UglyToad.PdfPig.PdfDocument.Open(New RalnoRo.Reporting.Helpers.ReportHelper(New SpacedReport()).RenderAsPDF())
        Assert.Equal(1, pdf.NumberOfPages)
      End Using
    End Sub

  End Class

End Namespace
