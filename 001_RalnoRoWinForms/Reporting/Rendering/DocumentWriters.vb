Imports ClosedXML.Excel
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing

Namespace Rendering

  ''' <summary>
  ''' Writes a report's sections, row by row, as an Excel workbook (ClosedXML) or a Word document
  ''' (Open XML SDK): titles first, grids as tables with their number formats.
  ''' </summary>
  Friend Module DocumentWriters

    ''' <summary>
    ''' An explicit title or subtitle wins over the report header's; If falls back only on Nothing,
    ''' so an empty string passed in yields no line rather than the header's text, giving zero to
    ''' two lines.
    ''' </summary>
    Private Function TitleLines(report As RalnoRoReport, title As String, subTitle As String) As List(Of String)
      Dim lines As New List(Of String)
      Dim t = If(title, report.Header?.TitleText)
      Dim s = If(subTitle, report.Header?.SubTitleText)
      If Not String.IsNullOrEmpty(t) Then lines.Add(t)
      If Not String.IsNullOrEmpty(s) Then lines.Add(s)
      Return lines
    End Function

    Public Function WriteXlsx(report As RalnoRoReport, sheetName As String, Optional title As String = Nothing, Optional subTitle As String = Nothing) As Byte()
      Using workbook As New XLWorkbook()
        ' A blank name becomes "Report", characters Excel forbids in sheet names become spaces,
        ' and the result is cut to Excel's 31-character limit.
        Dim name = If(String.IsNullOrWhiteSpace(sheetName), "Report", sheetName)
        For Each c In "[]:*?/\".ToCharArray()
          name = name.Replace(c, " "c)
        Next
        Dim sheet = workbook.Worksheets.Add(If(name.Length > 31, name.Substring(0, 31), name))
        Dim row = 1
        Dim titles = TitleLines(report, title, subTitle)
        For i = 0 To titles.Count - 1
          sheet.Cell(row, 1).Value = titles(i)
          ' Only the first title line is bold and 13 points; after the titles one blank row is
          ' left.
          sheet.Cell(row, 1).Style.Font.Bold = (i = 0)
          If i = 0 Then sheet.Cell(row, 1).Style.Font.FontSize = 13
          row += 1
        Next
        If titles.Count > 0 Then row += 1
        For Each section In report.ReportSections
          Dim rows = section.Export()
          For Each exportRow In rows
            For i = 0 To exportRow.Count - 1
              Dim cell = sheet.Cell(row, i + 1)
              Dim item = exportRow(i)
              ' FromObject gives the cell the Excel type of the value, so numbers and dates stay
              ' numbers and dates and the number format applies to them.
              cell.Value = XLCellValue.FromObject(item.Value)
              If item.NumberFormat IsNot Nothing Then cell.Style.NumberFormat.Format = item.NumberFormat
              If item.Bold Then cell.Style.Font.Bold = True
              Select Case item.Alignment
                Case AlignmentH.Right : cell.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Right
                Case AlignmentH.Center : cell.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
              End Select
              If exportRow.IsHeader Then
                cell.Style.Fill.BackgroundColor = XLColor.Gainsboro
                cell.Style.Alignment.WrapText = True
                cell.Style.Alignment.Vertical = XLAlignmentVerticalValues.Top
                ' Header widths in points are divided by 5.25 to get Excel's character-width
                ' units, so 120 points gives about 22.9; Math.Max keeps the widest header seen
                ' when several grids share a column.
                If item.Width > 0 Then sheet.Column(i + 1).Width = Math.Max(sheet.Column(i + 1).Width, item.Width / 5.25)
              End If
            Next
            row += 1
          Next
          ' A blank row separates a grid that wrote rows from whatever follows.
          If rows.Count > 0 AndAlso TypeOf section Is GridSection Then row += 1
        Next
        Using ms As New MemoryStream()
          workbook.SaveAs(ms)
          Return ms.ToArray()
        End Using
      End Using
    End Function

    Public Function WriteDocx(report As RalnoRoReport) As Byte()
      Using ms As New MemoryStream()
        Using document = WordprocessingDocument.Create(ms, DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
          Dim main = document.AddMainDocumentPart()
          Dim body As New W.Body()
          main.Document = New W.Document(body)
          For Each line In TitleLines(report, Nothing, Nothing)
            body.AppendChild(Paragraph(line, True))
          Next
          For Each section In report.ReportSections
            Dim rows = section.Export()
            If TypeOf section Is GridSection Then
              Dim table As New W.Table(New W.TableProperties(New W.TableBorders(
                New W.TopBorder With {.Val = W.BorderValues.Single}, New W.BottomBorder With {.Val = W.BorderValues.Single},
                New W.InsideHorizontalBorder With {.Val = W.BorderValues.Single}, New W.InsideVerticalBorder With {.Val = W.BorderValues.Single})))
              For Each exportRow In rows
                Dim tr As New W.TableRow()
                For Each cell In exportRow
                  ' Cells with a number format, and dates, go through ValueFormatter so the Word
                  ' text reads like the formatted value; others use plain ToString, with null as
                  ' empty text.
                  Dim text = If(cell.NumberFormat IsNot Nothing OrElse TypeOf cell.Value Is Date, ValueFormatter.FormatValue(cell.Value), If(cell.Value?.ToString(), ""))
                  tr.AppendChild(New W.TableCell(Paragraph(text, cell.Bold)))
                Next
                table.AppendChild(tr)
              Next
              body.AppendChild(table)
            Else
              For Each exportRow In rows
                ' Rows outside grids become one paragraph: the non-empty values joined by spaces,
                ' bold if any of them is bold.
                body.AppendChild(Paragraph(String.Join(" ", exportRow.Select(Function(c) c.Value?.ToString()).Where(Function(t) Not String.IsNullOrEmpty(t))), exportRow.Any(Function(c) c.Bold)))
              Next
            End If
          Next
          ' The part is saved here and the package closes at End Using, so the stream holds the
          ' whole document before ToArray reads it.
          main.Document.Save()
        End Using
        Return ms.ToArray()
      End Using
    End Function

    Private Function Paragraph(text As String, bold As Boolean) As W.Paragraph
      Dim run As New W.Run()
      If bold Then run.AppendChild(New W.RunProperties(New W.Bold()))
      ' Preserve keeps leading and trailing spaces, which Word would otherwise drop.
      run.AppendChild(New W.Text(If(text, "")) With {.Space = DocumentFormat.OpenXml.SpaceProcessingModeValues.Preserve})
      Return New W.Paragraph(run)
    End Function

  End Module

End Namespace
