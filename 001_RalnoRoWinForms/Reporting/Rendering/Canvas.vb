Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Namespace Rendering

  ''' <summary>
  ''' A font of the report's one family, by size and style.
  ''' </summary>
  Friend Structure ReportFont
    Public Size As Double
    Public Bold As Boolean
    Public Italic As Boolean
    Public Underline As Boolean

    Public Sub New(size As Double, Optional bold As Boolean = False, Optional italic As Boolean = False, Optional underline As Boolean = False)
      ' A size of zero or less falls back to 9 points, so no canvas is ever asked for a zero-sized
      ' font; New ReportFont(0, True) gives a 9-point bold font.
      Me.Size = If(size > 0, size, 9)
      Me.Bold = bold
      Me.Italic = italic
      Me.Underline = underline
    End Sub

    ''' <summary>
    ''' Every font either canvas builds uses this one family; for PDF output the FontResolver
    ''' ignores the family name it is given and picks a file by bold and italic alone.
    ''' </summary>
    Public Const Family As String = "Arial"
  End Structure

  ''' <summary>
  ''' Where a page is measured and drawn, in points from the top left corner: a PDF page through
  ''' PDFsharp, or a System.Drawing surface (page images, printer).
  ''' </summary>
  Friend Interface IReportCanvas
    ''' <summary>
    ''' All coordinates are points from the top left with y growing downwards, and text is placed by
    ''' the top left corner of its line, so LineHeight is the step from one line's y to the next.
    ''' </summary>
    Function MeasureWidth(text As String, font As ReportFont) As Double
    Function LineHeight(font As ReportFont) As Double
    Sub DrawText(text As String, font As ReportFont, color As Color, x As Double, y As Double)
    Sub DrawLine(color As Color, thickness As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double)
    Sub FillRectangle(color As Color, x As Double, y As Double, width As Double, height As Double)
    Sub DrawImage(image As Image, x As Double, y As Double, width As Double, height As Double)
    Sub FillPie(color As Color, x As Double, y As Double, width As Double, height As Double, startAngle As Double, sweepAngle As Double)
    ''' <summary>
    ''' Only the PDF canvas acts on this, linking the outline entry to the page as a whole; the
    ''' System.Drawing canvas ignores it.
    ''' </summary>
    Sub AddBookmark(title As String, y As Double)
  End Interface

#Region "PDF"

  ''' <summary>
  ''' The renderer makes one instance over a measure context to paginate (no page, so no bookmarks)
  ''' and one per PDF page to draw, so measuring and drawing share PDFsharp's font metrics.
  ''' </summary>
  Friend Class PdfCanvas
    Implements IReportCanvas

    Private ReadOnly _graphics As XGraphics
    Private ReadOnly _page As PdfPage
    ''' <summary>
    ''' Fonts are cached per canvas, keyed by size and style, so measuring the same font many times
    ''' during wrapping reuses one XFont.
    ''' </summary>
    Private ReadOnly _fonts As New Dictionary(Of String, XFont)

    Public Sub New(graphics As XGraphics, Optional page As PdfPage = Nothing)
      _graphics = graphics
      _page = page
    End Sub

    Private Function GetFont(font As ReportFont) As XFont
      ' For example a 9-point bold font has the key "9|True|False|False"; the family is not in the
      ' key because it is always ReportFont.Family.
      Dim key = $"{font.Size}|{font.Bold}|{font.Italic}|{font.Underline}"
      Dim f As XFont = Nothing
      If Not _fonts.TryGetValue(key, f) Then
        Dim style = XFontStyleEx.Regular
        If font.Bold Then style = style Or XFontStyleEx.Bold
        If font.Italic Then style = style Or XFontStyleEx.Italic
        If font.Underline Then style = style Or XFontStyleEx.Underline
        f = New XFont(ReportFont.Family, font.Size, style)
        _fonts(key) = f
      End If
      Return f
    End Function

    ''' <summary>
    ''' Alpha is carried over, so a semi-transparent colour stays semi-transparent in the PDF.
    ''' </summary>
    Private Shared Function ToXColor(color As Color) As XColor
      Return XColor.FromArgb(color.A, color.R, color.G, color.B)
    End Function

    Public Function MeasureWidth(text As String, font As ReportFont) As Double Implements IReportCanvas.MeasureWidth
      If String.IsNullOrEmpty(text) Then Return 0
      Return _graphics.MeasureString(text, GetFont(font)).Width
    End Function

    Public Function LineHeight(font As ReportFont) As Double Implements IReportCanvas.LineHeight
      ' This is the font's line spacing in points, which WrapText and DrawLines use to step from
      ' line to line.
      Return GetFont(font).GetHeight()
    End Function

    Public Sub DrawText(text As String, font As ReportFont, color As Color, x As Double, y As Double) Implements IReportCanvas.DrawText
      If String.IsNullOrEmpty(text) Then Return
      ' TopLeft makes y the top of the line, matching the System.Drawing canvas, so the same
      ' layout draws alike on both.
      _graphics.DrawString(text, GetFont(font), New XSolidBrush(ToXColor(color)), x, y, XStringFormats.TopLeft)
    End Sub

    Public Sub DrawLine(color As Color, thickness As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) Implements IReportCanvas.DrawLine
      _graphics.DrawLine(New XPen(ToXColor(color), thickness), x1, y1, x2, y2)
    End Sub

    Public Sub FillRectangle(color As Color, x As Double, y As Double, width As Double, height As Double) Implements IReportCanvas.FillRectangle
      ' Passing only a brush fills the rectangle with no outline.
      _graphics.DrawRectangle(New XSolidBrush(ToXColor(color)), x, y, width, height)
    End Sub

    Public Sub DrawImage(image As Image, x As Double, y As Double, width As Double, height As Double) Implements IReportCanvas.DrawImage
      ' The image is re-encoded to PNG in memory and read back as an XImage, because PDFsharp
      ' draws only its own image type; PNG keeps transparency, and this is done on every call, so
      ' the logo is re-encoded for each page.
      Using ms As New MemoryStream()
        image.Save(ms, Imaging.ImageFormat.Png)
        ms.Position = 0
        Using xi = XImage.FromStream(ms)
          _graphics.DrawImage(xi, x, y, width, height)
        End Using
      End Using
    End Sub

    Public Sub FillPie(color As Color, x As Double, y As Double, width As Double, height As Double, startAngle As Double, sweepAngle As Double) Implements IReportCanvas.FillPie
      ' The white 1-point outline separates neighbouring slices of a pie.
      _graphics.DrawPie(New XPen(XColors.White, 1), New XSolidBrush(ToXColor(color)), x, y, width, height, startAngle, sweepAngle)
    End Sub

    Public Sub AddBookmark(title As String, y As Double) Implements IReportCanvas.AddBookmark
      ' Outline entries belong to the page's owning document, so nothing is added on the measure
      ' canvas (no page) or for an empty title.
      If _page IsNot Nothing AndAlso Not String.IsNullOrEmpty(title) Then _page.Owner.Outlines.Add(title, _page, True)
    End Sub

  End Class

#End Region

#Region "System.Drawing"

  ''' <summary>
  ''' Draws on a System.Drawing surface scaled so that one unit is one point; fonts are sized in
  ''' those units too (text and shapes do not honour a page unit alike on every platform).
  ''' </summary>
  Friend Class GdiCanvas
    Implements IReportCanvas

    Private ReadOnly _graphics As Graphics
    Private ReadOnly _fonts As New Dictionary(Of String, Font)
    ''' <summary>
    ''' One shared format for measuring and drawing: GenericTypographic drops the padding GDI adds
    ''' around text, MeasureTrailingSpaces counts trailing spaces and NoWrap keeps each string on
    ''' one line, so the widths WrapText measures match what DrawText puts down.
    ''' </summary>
    Private Shared ReadOnly _format As StringFormat = CreateFormat()

    Public Sub New(graphics As Graphics)
      _graphics = graphics
      ' With pixel units scaled by DPI / 72, one unit is one point on any surface; at 96 DPI the
      ' scale is 1.333, so 72 units span 96 pixels, one inch.
      _graphics.PageUnit = GraphicsUnit.Pixel
      _graphics.ScaleTransform(graphics.DpiX / 72.0F, graphics.DpiY / 72.0F)
      _graphics.TextRenderingHint = Text.TextRenderingHint.AntiAlias
      _graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
    End Sub

    Private Shared Function CreateFormat() As StringFormat
      Dim f = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
      f.FormatFlags = f.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
      Return f
    End Function

    Private Function GetFont(font As ReportFont) As Font
      Dim key = $"{font.Size}|{font.Bold}|{font.Italic}|{font.Underline}"
      Dim f As Font = Nothing
      If Not _fonts.TryGetValue(key, f) Then
        Dim style = FontStyle.Regular
        If font.Bold Then style = style Or FontStyle.Bold
        If font.Italic Then style = style Or FontStyle.Italic
        If font.Underline Then style = style Or FontStyle.Underline
        ' The font is sized in pixels, which the scale transform turns into points, so font.Size
        ' is in the same units as every other coordinate.
        f = New Font(ReportFont.Family, CSng(font.Size), style, GraphicsUnit.Pixel)
        _fonts(key) = f
      End If
      Return f
    End Function

    Public Function MeasureWidth(text As String, font As ReportFont) As Double Implements IReportCanvas.MeasureWidth
      If String.IsNullOrEmpty(text) Then Return 0
      Return _graphics.MeasureString(text, GetFont(font), New PointF(0, 0), _format).Width
    End Function

    Public Function LineHeight(font As ReportFont) As Double Implements IReportCanvas.LineHeight
      Dim f = GetFont(font)
      ' Line spacing comes from the family's design metrics and the size alone, so it does not
      ' depend on the surface's DPI and pagination measured on one surface holds when drawn on
      ' another; a family with line spacing 2304 on an em of 2048 gives 9 × 2304 / 2048 = 10.125
      ' points at size 9.
      Return f.FontFamily.GetLineSpacing(f.Style) * f.Size / f.FontFamily.GetEmHeight(f.Style)
    End Function

    Public Sub DrawText(text As String, font As ReportFont, color As Color, x As Double, y As Double) Implements IReportCanvas.DrawText
      If String.IsNullOrEmpty(text) Then Return
      ' Brushes and pens are made and disposed on each call; only fonts are cached.
      Using b As New SolidBrush(color)
        _graphics.DrawString(text, GetFont(font), b, CSng(x), CSng(y), _format)
      End Using
    End Sub

    Public Sub DrawLine(color As Color, thickness As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) Implements IReportCanvas.DrawLine
      Using p As New Pen(color, CSng(thickness))
        _graphics.DrawLine(p, CSng(x1), CSng(y1), CSng(x2), CSng(y2))
      End Using
    End Sub

    Public Sub FillRectangle(color As Color, x As Double, y As Double, width As Double, height As Double) Implements IReportCanvas.FillRectangle
      Using b As New SolidBrush(color)
        _graphics.FillRectangle(b, CSng(x), CSng(y), CSng(width), CSng(height))
      End Using
    End Sub

    Public Sub DrawImage(image As Image, x As Double, y As Double, width As Double, height As Double) Implements IReportCanvas.DrawImage
      ' The image is stretched to the given box, whatever its own size.
      _graphics.DrawImage(image, CSng(x), CSng(y), CSng(width), CSng(height))
    End Sub

    Public Sub FillPie(color As Color, x As Double, y As Double, width As Double, height As Double, startAngle As Double, sweepAngle As Double) Implements IReportCanvas.FillPie
      Using b As New SolidBrush(color)
        _graphics.FillPie(b, CSng(x), CSng(y), CSng(width), CSng(height), CSng(startAngle), CSng(sweepAngle))
      End Using
    End Sub

    Public Sub AddBookmark(title As String, y As Double) Implements IReportCanvas.AddBookmark
    End Sub

  End Class

#End Region

End Namespace
