Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Namespace Rendering

  ''' <summary>
  ''' Lays a report's sections out on pages (blocks that do not fit start a new page, grid column
  ''' captions repeat there) and draws the pages with the header and footer, to PDF, to images or
  ''' to a printer.
  ''' </summary>
  Friend Class PageRenderer

    ''' <summary>
    ''' Pagination decides here which blocks go on a page, at which y, and whether the header shows,
    ''' so drawing the page recomputes nothing.
    ''' </summary>
    Friend Class Page
      Public ReadOnly Blocks As New List(Of PlacedBlock)
      Public HasHeader As Boolean
    End Class

    Private ReadOnly _report As RalnoRoReport
    Private ReadOnly _pageType As PageType
    Private ReadOnly _header As HeaderProperties
    Private ReadOnly _footer As FooterProperties
    ''' <summary>
    ''' Loaded once in the constructor, then reused for sizing and drawing on every page.
    ''' </summary>
    Private _logo As Image

    ''' <summary>
    ''' FOOTER_HEIGHT is reserved at the page bottom only when there is a footer; HEADER_GAP is left
    ''' below the header, with the separator line in its middle.
    ''' </summary>
    Private Const FOOTER_HEIGHT As Double = 20
    Private Const HEADER_GAP As Double = 8

    ''' <param name="extraHeader">Used when the report has no header of its own (a title given to OpenAsPDF).</param>
    Public Sub New(report As RalnoRoReport, Optional extraHeader As HeaderProperties = Nothing)
      _report = report
      _pageType = report.PageType
      ' The report's own header wins; extraHeader is used only when it has none.
      _header = If(report.Header, extraHeader)
      _footer = report.Footer
      _logo = LoadLogo(_header?.Logo)
    End Sub

    ''' <summary>
    ''' An Image is used as is, a Stream is rewound when it can seek, a byte array is wrapped in a
    ''' stream; anything else, including Nothing, gives no logo.
    ''' </summary>
    Private Shared Function LoadLogo(logo As Object) As Image
      If TypeOf logo Is Image Then Return CType(logo, Image)
      If TypeOf logo Is Stream Then
        Dim s = CType(logo, Stream)
        If s.CanSeek Then s.Position = 0
        Return Image.FromStream(s)
      End If
      If TypeOf logo Is Byte() Then Return Image.FromStream(New MemoryStream(CType(logo, Byte())))
      Return Nothing
    End Function

#Region "Pagination"

    Private Function LogoSize() As SizeF
      If _logo Is Nothing Then Return SizeF.Empty
      Dim scale = CDbl(If(_header.LogoScaleFactor, 1D))
      ' Pixels are taken as 96 per inch and turned into points, then scaled; a height over 60
      ' points is capped at 60 keeping the aspect ratio, so 400 × 200 pixels at scale 1 become 300
      ' × 150 points and then 120 × 60.
      Dim w = _logo.Width * 72.0 / 96.0 * scale
      Dim h = _logo.Height * 72.0 / 96.0 * scale
      If h > 60 Then w = w * 60 / h : h = 60
      Return New SizeF(CSng(w), CSng(h))
    End Function

    ''' <summary>
    ''' Title, subtitle, left text and right text, in that order, one entry each when not empty;
    ''' null font sizes fall back to the same defaults as HeaderProperties.
    ''' </summary>
    Private Function HeaderLines() As List(Of (Text As String, Font As ReportFont, Align As AlignmentH))
      Dim lines As New List(Of (Text As String, Font As ReportFont, Align As AlignmentH))
      If Not String.IsNullOrEmpty(_header.TitleText) Then lines.Add((_header.TitleText, New ReportFont(If(_header.TitleFontSize, 13), True), AlignmentH.Left))
      If Not String.IsNullOrEmpty(_header.SubTitleText) Then lines.Add((_header.SubTitleText, New ReportFont(If(_header.SubTitleFontSize, 10)), AlignmentH.Left))
      If Not String.IsNullOrEmpty(_header.LeftText) Then lines.Add((_header.LeftText, New ReportFont(If(_header.LeftFontSize, 9)), AlignmentH.Left))
      If Not String.IsNullOrEmpty(_header.RightText) Then lines.Add((_header.RightText, New ReportFont(If(_header.RightFontSize, 9)), AlignmentH.Right))
      Return lines
    End Function

    Private Function HeaderHeight(canvas As IReportCanvas) As Double
      If _header Is Nothing Then Return 0
      ' Each entry counts its line height once per line break, so the entries stack vertically;
      ' the header is as tall as the larger of that text and the logo, plus the gap.
      Dim text = HeaderLines().Sum(Function(l) canvas.LineHeight(l.Font) * l.Text.Split(CChar(vbLf)).Length)
      Return Math.Max(text, LogoSize().Height) + HEADER_GAP
    End Function

    Private Function ShowsHeader(pageIndex As Integer) As Boolean
      ' Page 0 always shows a header when there is one; later pages show it unless IsFirstPageOnly
      ' is set.
      Return _header IsNot Nothing AndAlso (pageIndex = 0 OrElse Not _header.IsFirstPageOnly)
    End Function

    ''' <summary>
    ''' Places every block of every section on pages.
    ''' </summary>
    Public Function Paginate(canvas As IReportCanvas) As List(Of Page)
      Dim pages As New List(Of Page)
      ' The lowest y a block may reach: page height less the bottom margin and, when there is a
      ' footer, the footer band.
      Dim bottom = _pageType.Height - _pageType.Margin - If(_footer IsNot Nothing, FOOTER_HEIGHT, 0)
      Dim page As Page = Nothing
      Dim y As Double
      ' The lambda updates the page and y it closes over; ShowsHeader reads pages.Count before the
      ' add, so the first page is index 0.
      Dim newPage = Sub()
                      page = New Page With {.HasHeader = ShowsHeader(pages.Count)}
                      pages.Add(page)
                      y = _pageType.Margin + If(page.HasHeader, HeaderHeight(canvas), 0)
                    End Sub
      newPage()
      ' PageContentHeight runs from the top margin to the bottom limit.
      Dim context As New LayoutContext With {.Canvas = canvas, .Width = _pageType.ContentWidth, .PageContentHeight = bottom - _pageType.Margin}
      For Each section In _report.ReportSections
        For Each block In section.Layout(context)
          ' Blank space that does not fit is dropped instead of opening a page with nothing but
          ' space.
          If block.IsBlankSpace AndAlso y + block.Height > bottom Then Continue For
          ' A new page starts only when the current one already holds a block, so a block taller
          ' than a page is placed alone and runs past the bottom instead of breaking forever.
          If page.Blocks.Count > 0 AndAlso (block.PageBreakBefore OrElse y + block.Height > bottom) Then
            newPage()
            If block.RepeatOnNewPage IsNot Nothing Then
              ' A grid's column captions go first on the new page and push its block down by their
              ' height.
              page.Blocks.Add(New PlacedBlock With {.Block = block.RepeatOnNewPage, .Y = y})
              y += block.RepeatOnNewPage.Height
            End If
          End If
          page.Blocks.Add(New PlacedBlock With {.Block = block, .Y = y})
          y += block.Height
        Next
        ' The section's spacer is added even when it passes the bottom; the next block then starts
        ' a new page.
        y += SpacerHeight(section.SpacerAfter)
      Next
      Return pages
    End Function

#End Region

#Region "Drawing"

    Public Sub DrawPage(canvas As IReportCanvas, page As Page, pageIndex As Integer, pageCount As Integer)
      Dim left = _pageType.Margin
      Dim width = _pageType.ContentWidth
      If page.HasHeader Then DrawHeader(canvas, left, _pageType.Margin, width)
      For Each placed In page.Blocks
        If placed.Block.Bookmark IsNot Nothing Then canvas.AddBookmark(placed.Block.Bookmark, placed.Y)
        placed.Block.Draw(canvas, left, placed.Y)
      Next
      If _footer IsNot Nothing Then
        Dim font As New ReportFont(8)
        ' The footer line sits 6 points into the reserved band, and the three footer texts are
        ' drawn 2 points below it on the same line: text on the left, page number centred, run
        ' date on the right.
        Dim y = _pageType.Height - _pageType.Margin - FOOTER_HEIGHT + 6
        canvas.DrawLine(Color.Gray, 0.5, left, y, left + width, y)
        DrawLines(canvas, {If(_footer.FooterText, "")}, font, Color.Black, left, y + 2, width, AlignmentH.Left)
        DrawLines(canvas, {$"Page {pageIndex + 1} of {pageCount}"}, font, Color.Black, left, y + 2, width, AlignmentH.Center)
        If _footer.RunDateTime.HasValue Then DrawLines(canvas, {_footer.RunDateTime.Value.ToString("dd MMM yyyy HH:mm")}, font, Color.Black, left, y + 2, width, AlignmentH.Right)
      End If
    End Sub

    Private Sub DrawHeader(canvas As IReportCanvas, x As Double, y As Double, width As Double)
      Dim logo = LogoSize()
      If _logo IsNot Nothing Then canvas.DrawImage(_logo, x, y, logo.Width, logo.Height)
      ' Text starts 10 points right of the logo and may run to the right edge of the content area.
      Dim tx = x + If(_logo IsNot Nothing, logo.Width + 10, 0)
      Dim ty = y
      For Each line In HeaderLines()
        ' Header lines break only at line breaks, not by width, which matches how HeaderHeight
        ' counts them.
        Dim wrapped = line.Text.Replace(vbCrLf, vbLf).Split(CChar(vbLf))
        DrawLines(canvas, wrapped, line.Font, Color.Black, tx, ty, x + width - tx, line.Align)
        ty += canvas.LineHeight(line.Font) * wrapped.Length
      Next
      If Not _header.HideSeparatorLine Then
        Dim ly = y + HeaderHeight(canvas) - HEADER_GAP / 2
        canvas.DrawLine(Color.Gray, 0.75, x, ly, x + width, ly)
      End If
    End Sub

#End Region

#Region "Targets"

    Public Function RenderPdf() As PdfDocument
      ' Fonts must be resolvable before the first XFont is built for measuring.
      FontResolver.Register()
      Dim document As New PdfDocument()
      Dim pages As List(Of Page)
      ' Measuring on a context the size of the page gives the same metrics that drawing on the PDF
      ' pages uses, so the blocks fit where pagination put them.
      Using measure = XGraphics.CreateMeasureContext(New XSize(_pageType.Width, _pageType.Height), XGraphicsUnit.Point, XPageDirection.Downwards)
        pages = Paginate(New PdfCanvas(measure))
      End Using
      For i = 0 To pages.Count - 1
        Dim pdfPage = document.AddPage()
        pdfPage.Width = XUnit.FromPoint(_pageType.Width)
        pdfPage.Height = XUnit.FromPoint(_pageType.Height)
        Using g = XGraphics.FromPdfPage(pdfPage)
          ' The page is passed so bookmarks can be added to the document's outline.
          DrawPage(New PdfCanvas(g, pdfPage), pages(i), i, pages.Count)
        End Using
      Next
      Return document
    End Function

    Private Function MeasurePages() As List(Of Page)
      ' A 1 × 1 bitmap serves only for measuring; the canvas's point scaling and DPI-free line
      ' heights make its results hold for any later surface.
      Using bmp As New Bitmap(1, 1), g = Graphics.FromImage(bmp)
        Return Paginate(New GdiCanvas(g))
      End Using
    End Function

    ''' <summary>
    ''' Each page drawn on a white bitmap at the given resolution.
    ''' </summary>
    Public Function RenderImages(dpi As Single) As List(Of Bitmap)
      Dim images As New List(Of Bitmap)
      Dim pages = MeasurePages()
      For i = 0 To pages.Count - 1
        ' Page points times dpi / 72 give pixels; A4 portrait at 150 dpi gives 595 × 150 / 72 ≈
        ' 1239.6, rounded to 1240, by 842 × 150 / 72 ≈ 1754.2, rounded to 1754.
        Dim bmp As New Bitmap(CInt(_pageType.Width * dpi / 72), CInt(_pageType.Height * dpi / 72))
        ' The bitmap's resolution sets the canvas's scale, so one unit is one point at this dpi.
        bmp.SetResolution(dpi, dpi)
        Using g = Graphics.FromImage(bmp)
          g.Clear(Color.White)
          DrawPage(New GdiCanvas(g), pages(i), i, pages.Count)
        End Using
        images.Add(bmp)
      Next
      Return images
    End Function

    ''' <summary>
    ''' Sends the pages to the printer that the settings name.
    ''' </summary>
    Public Sub Print(printerSettings As PrinterSettings, documentName As String)
      Dim pages = MeasurePages()
      Dim index = 0
      Using document As New PrintDocument()
        document.DocumentName = documentName
        If printerSettings IsNot Nothing Then document.PrinterSettings = printerSettings
        ' Orientation follows the page type; the paper size comes from the printer settings.
        document.DefaultPageSettings.Landscape = _pageType.IsLandscape
        ' Each PrintPage event draws the page at the captured index and moves it on; the pages
        ' were measured before printing began.
        AddHandler document.PrintPage,
          Sub(sender, e)
            Dim g = e.Graphics
            Dim canvas As New GdiCanvas(g)
            ' The printer's origin is the corner of its printable area; the hard margins, in
            ' hundredths of an inch, times 0.72 give points, and the translation, applied inside
            ' the canvas's point scaling, moves the origin back to the paper edge so the report's
            ' margins are measured from there.
            g.TranslateTransform(-e.PageSettings.HardMarginX * 0.72F, -e.PageSettings.HardMarginY * 0.72F)
            DrawPage(canvas, pages(index), index, pages.Count)
            index += 1
            ' Printing stops after the last measured page.
            e.HasMorePages = index < pages.Count
          End Sub
        document.Print()
      End Using
    End Sub

#End Region

  End Class

End Namespace
