Namespace Rendering

  ''' <summary>
  ''' One piece of a laid-out section that is kept on one page. Draw gets the canvas and the top
  ''' left corner of the block.
  ''' </summary>
  Friend Class LayoutBlock
    Public Height As Double
    Public Draw As Action(Of IReportCanvas, Double, Double)
    ''' <summary>Drawn first when this block starts a new page (a grid's column captions).</summary>
    Public RepeatOnNewPage As LayoutBlock
    Public PageBreakBefore As Boolean
    Public Bookmark As String
    ''' <summary>Space only: dropped where it does not fit, so it never starts a page.</summary>
    Public IsBlankSpace As Boolean

    Public Sub New(height As Double, draw As Action(Of IReportCanvas, Double, Double))
      Me.Height = height
      Me.Draw = draw
    End Sub
  End Class

  ''' <summary>
  ''' A block placed on a page.
  ''' </summary>
  Friend Class PlacedBlock
    Public Block As LayoutBlock
    Public Y As Double
  End Class

  ''' <summary>
  ''' What a section needs to lay itself out: the canvas to measure on and the width it has.
  ''' </summary>
  Friend Class LayoutContext
    Public Canvas As IReportCanvas
    Public Width As Double
    Public PageContentHeight As Double
  End Class

  ''' <summary>
  ''' Text measuring, wrapping and drawing shared by the sections.
  ''' </summary>
  Friend Module TextLayout

    Public Const CellPadding As Double = 3

    ''' <summary>
    ''' Breaks text into lines no wider than width: at line breaks, then between words, and inside
    ''' a word that is wider than a line.
    ''' </summary>
    Public Function WrapText(canvas As IReportCanvas, text As String, font As ReportFont, width As Double) As List(Of String)
      Dim lines As New List(Of String)
      If text Is Nothing Then text = ""
      For Each paragraph In text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(CChar(vbLf))
        Dim current = ""
        For Each word In paragraph.Split(" "c)
          Dim candidate = If(current.Length = 0, word, current & " " & word)
          If canvas.MeasureWidth(candidate, font) <= width OrElse candidate.Length = 0 Then
            current = candidate
            Continue For
          End If
          If current.Length > 0 Then lines.Add(current)
          current = word
          ' A word wider than the line is cut into pieces that fit.
          While current.Length > 1 AndAlso canvas.MeasureWidth(current, font) > width
            Dim n = current.Length - 1
            While n > 1 AndAlso canvas.MeasureWidth(current.Substring(0, n), font) > width
              n -= 1
            End While
            lines.Add(current.Substring(0, n))
            current = current.Substring(n)
          End While
        Next
        lines.Add(current)
      Next
      Return lines
    End Function

    ''' <summary>
    ''' Draws lines of text inside a box of the given width, aligned as asked.
    ''' </summary>
    Public Sub DrawLines(canvas As IReportCanvas, lines As IEnumerable(Of String), font As ReportFont, color As Color, x As Double, y As Double, width As Double, alignment As AlignmentH)
      Dim lineHeight = canvas.LineHeight(font)
      For Each line In lines
        Dim lx = x
        Select Case alignment
          Case AlignmentH.Center : lx = x + (width - canvas.MeasureWidth(line, font)) / 2
          Case AlignmentH.Right : lx = x + width - canvas.MeasureWidth(line, font)
        End Select
        canvas.DrawText(line, font, color, lx, y)
        y += lineHeight
      Next
    End Sub

    ''' <summary>
    ''' Draws the sides of a box that the border flags ask for.
    ''' </summary>
    Public Sub DrawBorder(canvas As IReportCanvas, border As AbstractBorderType, x As Double, y As Double, width As Double, height As Double)
      Dim c = Color.Gray
      If border.HasFlag(AbstractBorderType.Top) Then canvas.DrawLine(c, 0.5, x, y, x + width, y)
      If border.HasFlag(AbstractBorderType.Bottom) Then canvas.DrawLine(c, 0.5, x, y + height, x + width, y + height)
      If border.HasFlag(AbstractBorderType.Left) Then canvas.DrawLine(c, 0.5, x, y, x, y + height)
      If border.HasFlag(AbstractBorderType.Right) Then canvas.DrawLine(c, 0.5, x + width, y, x + width, y + height)
    End Sub

  End Module

End Namespace
