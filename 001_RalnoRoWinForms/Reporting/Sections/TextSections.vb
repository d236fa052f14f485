Namespace Sections

  ''' <summary>
  ''' A block of paragraphs kept together on one page (split by paragraph only when it is taller
  ''' than half a page): captions in plain text, answers (isValue) indented below them.
  ''' </summary>
  Public Class NonBreakingTextSection
    Inherits ReportSection

    ''' <summary>
    ''' One paragraph as AddParagraph stores it. Text is never Nothing.
    ''' </summary>
    Friend Class Paragraph
      Public Text As String
      Public IsValue As Boolean
      Public Color As Color?
      Public Bold As Boolean
      Public RightAligned As Boolean
    End Class

    Private ReadOnly _alignmentH As AlignmentH
    Private ReadOnly _border As AbstractBorderType
    Private ReadOnly _indent As Integer
    Private ReadOnly _paragraphs As New List(Of Paragraph)

    Public Const FONT_SIZE As Double = 9
    Public Const VALUE_INDENT As Double = 12

    ''' <summary>
    ''' Exposes the live list, so changes made through it reach Layout and Export.
    ''' </summary>
    Friend ReadOnly Property Paragraphs As List(Of Paragraph)
      Get
        Return _paragraphs
      End Get
    End Property

    ''' <remarks>reportPageType is another name callers give pageType.</remarks>
    Public Sub New(Optional pageType As PageType = Nothing,
                   Optional alignmentH As AlignmentH = AlignmentH.Left,
                   Optional border As AbstractBorderType = AbstractBorderType.None,
                   Optional addSpacer As Boolean = True,
                   Optional b5 As Boolean = False,
                   Optional o6 As Object = Nothing, Optional o7 As Object = Nothing, Optional o8 As Object = Nothing,
                   Optional b9 As Boolean = False, Optional b10 As Boolean = False,
                   Optional indent As Integer = 0,
                   Optional o12 As Object = Nothing,
                   Optional reportPageType As PageType = Nothing)
      ' pageType wins. When both are Nothing, the base class falls back to A4 portrait.
      MyBase.New(If(pageType, reportPageType))
      _alignmentH = alignmentH
      _border = border
      _indent = indent
      ' addSpacer False removes the space after the section.
      If Not addSpacer Then SpacerAfter = SpacerType.None
    End Sub

    ''' <summary>
    ''' Adds a paragraph. A value (isValue) is indented under its caption; formatString formats
    ''' text that holds a number or date ("{0:###,0.00}", "{0:dd MMM yyyy}"). The named parameters
    ''' after isDate are other names callers give the same settings.
    ''' </summary>
    Public Sub AddParagraph(Optional text As String = Nothing,
                            Optional isValue As Boolean = False,
                            Optional color As Color? = Nothing,
                            Optional formatString As String = Nothing,
                            Optional isNumeric As Boolean = False,
                            Optional isDate As Boolean = False,
                            Optional paragraph As String = Nothing, Optional caption As String = Nothing,
                            Optional addSpace As Boolean? = Nothing, Optional newLine As Boolean? = Nothing, Optional useValueAsFlag As Boolean? = Nothing,
                            Optional bColor As Color? = Nothing, Optional foreColor As Color? = Nothing, Optional textColor As Color? = Nothing,
                            Optional itemColor As Color? = Nothing, Optional fontColor As Color? = Nothing,
                            Optional bold As Boolean = False, Optional bBold As Boolean = False, Optional boldItem As Boolean = False,
                            Optional formatStr As String = Nothing, Optional numberFormat As String = Nothing, Optional parFormatString As String = Nothing,
                            Optional stringFormat As String = Nothing, Optional dataFormat As String = Nothing,
                            Optional bolIsNumeric As Boolean = False, Optional treatAsNumeric As Boolean = False, Optional isCurrency As Boolean = False,
                            Optional rightAlign As Boolean = False, Optional isRightAligned As Boolean = False,
                            Optional parIsDateTime As Boolean = False, Optional addPaddingMonthAndDay As Boolean = False,
                            Optional replaceCrLfWithLineBreak As Boolean = False)
      ' The text is the first non-Nothing of text, paragraph and caption. The format is chosen the
      ' same way from its aliases.
      Dim t = If(text, If(paragraph, caption))
      Dim fmt = If(formatString, If(formatStr, If(numberFormat, If(parFormatString, If(stringFormat, dataFormat)))))
      ' FormatText changes the text only when it parses as a number or a date; any other text
      ' stays as given.
      t = ValueFormatter.FormatText(t, fmt)
      ' IsValue takes the first given of addSpace, newLine and useValueAsFlag, else isValue. The
      ' colour is the first given of its aliases. Any bold or right-align flag turns that setting
      ' on.
      _paragraphs.Add(New Paragraph With {
        .Text = If(t, ""),
        .IsValue = If(addSpace, If(newLine, If(useValueAsFlag, isValue))),
        .Color = If(color, If(bColor, If(foreColor, If(textColor, If(itemColor, fontColor))))),
        .Bold = bold OrElse bBold OrElse boldItem,
        .RightAligned = rightAlign OrElse isRightAligned
      })
    End Sub

    ''' <summary>
    ''' Wraps every paragraph to its width and measures it. The whole section becomes one bordered
    ''' block when it fits in half a page, otherwise one block per paragraph.
    ''' </summary>
    Friend Overrides Function Layout(context As LayoutContext) As List(Of LayoutBlock)
      Dim canvas = context.Canvas
      ' Text width inside the indent and the padding on both sides.
      Dim width = context.Width - _indent - 2 * CellPadding
      Dim pieces As New List(Of (Lines As List(Of String), Font As ReportFont, Color As Color, X As Double, Width As Double, Align As AlignmentH))
      For Each p In _paragraphs
        Dim font As New ReportFont(FONT_SIZE, p.Bold)
        ' Values are shifted right by VALUE_INDENT and narrowed by the same amount, so they stay
        ' inside the box.
        Dim x = If(p.IsValue, VALUE_INDENT, 0)
        Dim align = If(p.RightAligned, AlignmentH.Right, _alignmentH)
        pieces.Add((WrapText(canvas, p.Text, font, width - x), font, If(p.Color, Color.Black), x, width - x, align))
      Next
      Dim heights = pieces.Select(Function(p) p.Lines.Count * canvas.LineHeight(p.Font)).ToList()
      ' Total height includes padding above and below all paragraphs.
      Dim total = heights.Sum() + 2 * CellPadding
      Dim blocks As New List(Of LayoutBlock)
      Dim indent = _indent
      Dim border = _border
      ' Example: with content height 700, a section up to 350 high is kept together on one page.
      If total <= context.PageContentHeight / 2 Then
        blocks.Add(New LayoutBlock(total,
          Sub(c, x, y)
            Dim py = y + CellPadding
            For i = 0 To pieces.Count - 1
              DrawLines(c, pieces(i).Lines, pieces(i).Font, pieces(i).Color, x + indent + CellPadding + pieces(i).X, py, pieces(i).Width, pieces(i).Align)
              py += heights(i)
            Next
            ' The border surrounds the whole block across the page width less the indent.
            DrawBorder(c, border, x + indent, y, context.Width - indent, total)
          End Sub))
      Else
        ' When split, each paragraph is its own block with no padding or border, so page breaks
        ' fall only between paragraphs.
        For i = 0 To pieces.Count - 1
          Dim piece = pieces(i)
          blocks.Add(New LayoutBlock(heights(i), Sub(c, x, y) DrawLines(c, piece.Lines, piece.Font, piece.Color, x + indent + CellPadding + piece.X, y, piece.Width, piece.Align)))
        Next
      End If
      Return blocks
    End Function

    Friend Overrides Function Export() As List(Of ExportRow)
      Return _paragraphs.Select(Function(p)
                                  Dim r As New ExportRow
                                  ' A leading empty cell puts an answer one column right of its
                                  ' caption.
                                  If p.IsValue Then r.Add(New ExportCell(Nothing))
                                  r.Add(New ExportCell(p.Text, p.Bold))
                                  Return r
                                End Function).ToList()
    End Function

  End Class

  ''' <summary>
  ''' A line of text (a title, a note) with its font, colours and border; built by
  ''' RalnoRoReport.AddTextSection.
  ''' </summary>
  Friend Class TextSection
    Inherits ReportSection

    ''' <summary>
    ''' Text, box and spacing settings, set by the caller before Layout.
    ''' </summary>
    Public Text As String
    Public Width As Double?
    Public AlignmentH As AlignmentH
    Public Border As AbstractBorderType
    Public Font As ReportFont
    Public ForeColor As Color?
    Public BackColor As Color?
    Public IsSectionTitle As Boolean
    ''' <summary>
    ''' FrontSpace and BackSpace add space above and below the box, but only when the text stays in
    ''' one block.
    ''' </summary>
    Public FrontSpace As Double
    Public BackSpace As Double
    ''' <summary>
    ''' Indent shifts the box right and narrows it by the same amount.
    ''' </summary>
    Public Indent As Double

    Public Sub New(pageType As PageType)
      MyBase.New(pageType)
    End Sub

    Friend Overrides Function Layout(context As LayoutContext) As List(Of LayoutBlock)
      Dim canvas = context.Canvas
      ' Example: page width 500, Width 300 and Indent 20 give a 280 wide box. A Width above the
      ' page width is cut to it.
      Dim boxWidth = Math.Min(If(Width, context.Width), context.Width) - Indent
      Dim lines = WrapText(canvas, Text, Font, boxWidth - 2 * CellPadding)
      Dim lineHeight = canvas.LineHeight(Font)
      Dim blocks As New List(Of LayoutBlock)
      ' The closures read the fields through self when drawn, so they use the field values at draw
      ' time.
      Dim self = Me
      Dim textHeight = lines.Count * lineHeight + 2 * CellPadding
      ' Text taller than half a page is not kept as one block.
      If textHeight <= context.PageContentHeight / 2 Then
        Dim block = New LayoutBlock(FrontSpace + textHeight + BackSpace,
          Sub(c, x, y)
            Dim bx = x + self.Indent
            Dim by = y + self.FrontSpace
            If self.BackColor.HasValue Then c.FillRectangle(self.BackColor.Value, bx, by, boxWidth, textHeight)
            DrawLines(c, lines, self.Font, If(self.ForeColor, Color.Black), bx + CellPadding, by + CellPadding, boxWidth - 2 * CellPadding, self.AlignmentH)
            DrawBorder(c, self.Border, bx, by, boxWidth, textHeight)
          End Sub)
        ' A section title block carries its text as a bookmark.
        If IsSectionTitle Then block.Bookmark = Text
        blocks.Add(block)
      Else
        ' Long text breaks across pages line by line.
        For Each line In lines
          ' Each line becomes its own block without background, border or front and back space, so
          ' the text can break between any two lines.
          Dim l = line
          blocks.Add(New LayoutBlock(lineHeight, Sub(c, x, y) DrawLines(c, {l}, self.Font, If(self.ForeColor, Color.Black), x + self.Indent + CellPadding, y, boxWidth - 2 * CellPadding, self.AlignmentH)))
        Next
      End If
      Return blocks
    End Function

    Friend Overrides Function Export() As List(Of ExportRow)
      Return New List(Of ExportRow) From {New ExportRow From {New ExportCell(Text, Font.Bold)}}
    End Function

  End Class

  ''' <summary>
  ''' Empty space, a horizontal rule, a page break or a bookmark (PDF outline entry).
  ''' </summary>
  Friend Class SpacerSection
    Inherits ReportSection

    Public Height As Double
    Public DrawLine As Boolean
    Public PageBreak As Boolean
    Public Bookmark As String

    Public Sub New(pageType As PageType)
      MyBase.New(pageType)
      ' A spacer adds no extra space after itself.
      SpacerAfter = SpacerType.None
    End Sub

    Friend Overrides Function Layout(context As LayoutContext) As List(Of LayoutBlock)
      Dim self = Me
      ' The block counts as blank space only when it has no page break, rule or bookmark.
      Dim block As New LayoutBlock(Height,
        Sub(c, x, y)
          ' The optional rule is drawn gray across the full width, halfway down the spacer's
          ' height.
          If self.DrawLine Then c.DrawLine(Color.Gray, 0.75, x, y + self.Height / 2, x + context.Width, y + self.Height / 2)
        End Sub) With {.PageBreakBefore = PageBreak, .Bookmark = Bookmark, .IsBlankSpace = Not (PageBreak OrElse DrawLine OrElse Bookmark IsNot Nothing)}
      Return New List(Of LayoutBlock) From {block}
    End Function

    Friend Overrides Function Export() As List(Of ExportRow)
      ' A bookmark gives no export row. Every other spacer, including page breaks and rules, gives
      ' one empty row.
      If Bookmark IsNot Nothing Then Return New List(Of ExportRow)
      Return New List(Of ExportRow) From {New ExportRow}
    End Function

  End Class

End Namespace
