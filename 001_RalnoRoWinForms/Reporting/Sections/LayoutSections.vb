Namespace Sections

  ''' <summary>
  ''' Items flowing left to right in rows of a number of columns; an item spans one or more columns
  ''' (each as wide as it is given, else an equal share of the page) and a row ends when its
  ''' columns are used up or the next item does not fit.
  ''' </summary>
  Public Class FlowTextSection
    Inherits ReportSection

    ''' <summary>
    ''' One entry as AddItem stores it. Text is never Nothing and Span is at least 1. Width, when
    ''' set and positive, is the width of one spanned column, so Layout multiplies it by Span.
    ''' </summary>
    Private Class Item
      Public Text As String
      Public Span As Integer
      Public Width As Double?
      Public AlignmentH As AlignmentH
      Public Bold As Boolean
      Public ForeColor As Color?
      Public BackColor As Color?
    End Class

    ''' <summary>
    ''' Number of column slots per row, at least 1. Layout and Export both start a new row when the
    ''' spans of a row would go past it.
    ''' </summary>
    Private ReadOnly _columns As Integer
    ''' <summary>
    ''' Left offset for every row. It is taken off the page width before the slot width is worked
    ''' out.
    ''' </summary>
    Private ReadOnly _indent As Integer
    Private ReadOnly _items As New List(Of Item)

    Public Sub New(pageType As PageType, Optional columns As Integer = 1, Optional o3 As Object = Nothing, Optional indent As Integer = 0, Optional b5 As Boolean = False)
      MyBase.New(pageType)
      ' Clamping to 1 keeps the slot division in Layout from using a zero or negative column
      ' count.
      _columns = Math.Max(1, columns)
      _indent = indent
    End Sub

    Public Sub AddItem(text As String,
                       Optional span As Integer = 1, Optional o3 As Object = Nothing, Optional o4 As Object = Nothing,
                       Optional width As Integer? = Nothing,
                       Optional alignmentH As AlignmentH = AlignmentH.Left, Optional o7 As Object = Nothing,
                       Optional alignmentV As AlignmentV = AlignmentV.Top,
                       Optional bold As Boolean = False, Optional o10 As Object = Nothing,
                       Optional foreColor As Color? = Nothing, Optional backColor As Color? = Nothing,
                       Optional padding As Integer = 0,
                       Optional b14 As Boolean = False, Optional b15 As Boolean = False, Optional b16 As Boolean = False, Optional b17 As Boolean = False,
                       Optional b18 As Boolean = False, Optional b19 As Boolean = False, Optional b20 As Boolean = False, Optional b21 As Boolean = False)
      ' Nothing text becomes an empty string and a span below 1 becomes 1. The item keeps the
      ' text, span, width, horizontal alignment, boldness and colours.
      _items.Add(New Item With {.Text = If(text, ""), .Span = Math.Max(1, span), .Width = width, .AlignmentH = alignmentH, .Bold = bold, .ForeColor = foreColor, .BackColor = backColor})
    End Sub

    ''' <summary>
    ''' Adds a number formatted with format ("{0:###,0.00}"); Nothing shows an empty item.
    ''' </summary>
    Public Sub AddDecimalItem(value As Decimal?, Optional format As String = Nothing,
                              Optional span As Integer = 1, Optional width As Integer? = Nothing,
                              Optional alignmentH As AlignmentH = AlignmentH.Right, Optional o6 As Object = Nothing,
                              Optional alignmentV As AlignmentV = AlignmentV.Top,
                              Optional bold As Boolean = False, Optional o9 As Object = Nothing,
                              Optional foreColor As Color? = Nothing, Optional backColor As Color? = Nothing,
                              Optional padding As Integer = 0,
                              Optional b13 As Boolean = False, Optional b14 As Boolean = False, Optional b15 As Boolean = False, Optional b16 As Boolean = False,
                              Optional b17 As Boolean = False, Optional b18 As Boolean = False, Optional b19 As Boolean = False, Optional b20 As Boolean = False)
      ' A missing value still adds an empty item that takes its span, so the items after it keep
      ' their columns. The settings reach AddItem by position.
      AddItem(If(value.HasValue, ValueFormatter.FormatValue(value.Value, format), ""), span, , , width, alignmentH, , alignmentV, bold, , foreColor, backColor, padding)
    End Sub

    ''' <summary>
    ''' Items are placed row by row. Each item gets a width and its text is wrapped to that width.
    ''' It joins the current row until the row's spans or width run out. Then flush turns the row
    ''' into one LayoutBlock, as tall as its tallest cell.
    ''' </summary>
    Friend Overrides Function Layout(context As LayoutContext) As List(Of LayoutBlock)
      Dim canvas = context.Canvas
      ' Example: page width 500 and indent 20 give 480 available. With 4 columns each slot is 120.
      Dim available = context.Width - _indent
      Dim slot = available / _columns
      Dim blocks As New List(Of LayoutBlock)
      Dim row As New List(Of (Item As Item, X As Double, Width As Double, Lines As List(Of String), Font As ReportFont))
      Dim used As Double = 0
      Dim usedSpans = 0
      ' flush closes the current row. The loop resets usedSpans itself right after calling it, and
      ' the call after the loop emits the last row.
      Dim flush = Sub()
                    If row.Count = 0 Then Return
                    ' The row is copied because it is cleared below, while the draw closure runs
                    ' later when the page is rendered.
                    Dim cells = row.ToList()
                    ' Row height is the tallest cell's line count times its font's line height,
                    ' plus padding above and below. For example, cells of 1 and 3 lines at height
                    ' 11 give 33 plus 2 * CellPadding.
                    Dim height = cells.Max(Function(c) c.Lines.Count * canvas.LineHeight(c.Font)) + 2 * CellPadding
                    Dim indent = _indent
                    blocks.Add(New LayoutBlock(height,
                      Sub(c, x, y)
                        For Each cell In cells
                          ' The background fills the full row height, so cells in one row match
                          ' even when their text is shorter.
                          If cell.Item.BackColor.HasValue Then c.FillRectangle(cell.Item.BackColor.Value, x + indent + cell.X, y, cell.Width, height)
                          ' Text is inset by CellPadding on each side and is black unless a fore
                          ' colour was given.
                          DrawLines(c, cell.Lines, cell.Font, If(cell.Item.ForeColor, Color.Black), x + indent + cell.X + CellPadding, y + CellPadding, cell.Width - 2 * CellPadding, cell.Item.AlignmentH)
                        Next
                      End Sub))
                    row.Clear()
                    used = 0
                  End Sub
      For Each item In _items
        ' Example with slot 120: span 2 and no width gives 240, and Width 100 with span 2 gives
        ' 200. A result over the available width is cut to it, so one item never needs more than a
        ' full row.
        Dim w = Math.Min(If(item.Width.HasValue AndAlso item.Width.Value > 0, item.Width.Value * item.Span, slot * item.Span), available)
        ' A new row starts when the item would pass the available width (with half a unit of
        ' tolerance) or the column count. On an empty row flush returns at once, so an item too
        ' large for any row is still placed, alone.
        If used + w > available + 0.5 OrElse usedSpans + item.Span > _columns Then flush() : usedSpans = 0
        ' Every item is drawn at size 9, bold only when asked.
        Dim font As New ReportFont(9, item.Bold)
        ' The cell's X is the width already used in the row. The wrap width never drops below 1.
        row.Add((item, used, w, WrapText(canvas, item.Text, font, Math.Max(1, w - 2 * CellPadding)), font))
        used += w
        usedSpans += item.Span
      Next
      flush()
      Return blocks
    End Function

    ''' <summary>
    ''' Export rows break on span count only, not on widths, so one export row can hold items that
    ''' Layout put on separate rows. The current.Count test keeps an empty row out when an item
    ''' alone spans more than the columns.
    ''' </summary>
    Friend Overrides Function Export() As List(Of ExportRow)
      Dim rows As New List(Of ExportRow)
      Dim current As New ExportRow
      Dim used = 0
      For Each item In _items
        If used + item.Span > _columns AndAlso current.Count > 0 Then rows.Add(current) : current = New ExportRow : used = 0
        ' Each item becomes one cell whatever its span.
        current.Add(New ExportCell(item.Text, item.Bold))
        used += item.Span
      Next
      If current.Count > 0 Then rows.Add(current)
      Return rows
    End Function

  End Class

  ''' <summary>
  ''' Columns of caption / value pairs side by side; values come from the first row of the data
  ''' (by field name) or are given as text.
  ''' </summary>
  Public Class ListSection
    Inherits ReportSection

    ''' <summary>
    ''' One column of a list section.
    ''' </summary>
    Public Class ListColumn

      ''' <summary>
      ''' One caption/value row. Value is already formatted text, or Nothing when neither info nor
      ''' the field supplied one.
      ''' </summary>
      Friend Class Item
        Public Caption As String
        Public Value As String
        Public Wrap As Boolean
        Public BoldInfo As Boolean
        Public TextColor As Color?
        Public BackColor As Color?
        Public CaptionTextColor As Color?
        Public CaptionBackColor As Color?
      End Class

      ''' <summary>
      ''' The owning section; AddItem reads its data table through this.
      ''' </summary>
      Private ReadOnly _section As ListSection
      Friend ReadOnly CaptionWidth As Double
      ''' <summary>
      ''' Nothing means the value part takes a share of the width the page has left after the fixed
      ''' widths.
      ''' </summary>
      Friend ReadOnly InfoWidth As Double?
      Friend ReadOnly Items As New List(Of Item)

      Friend Sub New(section As ListSection, captionWidth As Double, infoWidth As Double?)
        _section = section
        Me.CaptionWidth = captionWidth
        Me.InfoWidth = infoWidth
      End Sub

      ''' <summary>
      ''' Adds a caption and the value of fieldName (or info text); no arguments leave a blank row.
      ''' </summary>
      Public Sub AddItem(Optional caption As String = Nothing, Optional fieldName As String = Nothing, Optional info As String = Nothing,
                         Optional o4 As Object = Nothing, Optional o5 As Object = Nothing, Optional o6 As Object = Nothing,
                         Optional lines As Integer = 1, Optional o8 As Object = Nothing, Optional o9 As Object = Nothing, Optional o10 As Object = Nothing,
                         Optional b11 As Boolean = False,
                         Optional wrapText As Boolean = False, Optional lastItemInColumn As Boolean = False, Optional boldInfo As Boolean = False,
                         Optional format As String = Nothing,
                         Optional textColor As Color? = Nothing, Optional bgColor As Color? = Nothing,
                         Optional captionTextColor As Color? = Nothing, Optional captionBgColor As Color? = Nothing)
        ' Given info text wins over the field. The field is read only when data is present, has at
        ' least one row and contains the column; otherwise the value stays Nothing and shows
        ' blank.
        Dim value = info
        Dim data = _section._data
        If value Is Nothing AndAlso fieldName IsNot Nothing AndAlso data IsNot Nothing AndAlso data.Rows.Count > 0 AndAlso data.Columns.Contains(fieldName) Then
          Dim v = data.Rows(0)(fieldName)
          ' Boolean values come out as Yes/No. Other values are formatted as text with the
          ' optional format.
          value = ValueFormatter.FormatValue(v, format, If(TypeOf v Is Boolean, ColumnType.Boolean, ColumnType.Text))
        End If
        ' Wrap is set by wrapText or by a line count above 1. Without it the value is drawn as a
        ' single line.
        Items.Add(New Item With {.Caption = caption, .Value = value, .Wrap = wrapText OrElse lines > 1, .BoldInfo = boldInfo,
                  .TextColor = textColor, .BackColor = bgColor, .CaptionTextColor = captionTextColor, .CaptionBackColor = captionBgColor})
      End Sub

    End Class

    ''' <summary>
    ''' The first row of this table supplies values. It is read only while items are added, so it
    ''' must be passed to the constructor before any AddItem call.
    ''' </summary>
    Private ReadOnly _data As DataTable
    Private ReadOnly _rowHeight As Double
    Private ReadOnly _drawOutline As Boolean
    Private ReadOnly _outerBorder As BorderType
    Private ReadOnly _innerBorder As BorderType
    Private ReadOnly _columns As New List(Of ListColumn)

    Public Sub New(pageType As PageType, Optional data As DataTable = Nothing, Optional o3 As Object = Nothing,
                   Optional rowSpacerHeight As Integer = 20, Optional drawOutline As Boolean = False, Optional b6 As Boolean = False,
                   Optional borderWidth As Integer = 8,
                   Optional outerBorder As BorderType = BorderType.None, Optional innerBorder As BorderType = BorderType.None)
      MyBase.New(pageType)
      _data = data
      ' Minimum row height: 20 gives 15, and zero or a negative value falls back to 14.
      _rowHeight = If(rowSpacerHeight > 0, rowSpacerHeight * 0.75, 14)
      _drawOutline = drawOutline
      _outerBorder = outerBorder
      _innerBorder = innerBorder
    End Sub

    ''' <summary>
    ''' Columns are placed left to right in the order they are created. Items added to the returned
    ''' column stack downward in it.
    ''' </summary>
    Public Function NewColumn(Optional captionWidth As Integer = 0, Optional infoWidth As Integer? = Nothing, Optional o3 As Integer = 0, Optional maxHeight As Integer = 30) As ListColumn
      Dim column As New ListColumn(Me, captionWidth, infoWidth)
      _columns.Add(column)
      Return column
    End Function

    ''' <summary>
    ''' Builds one block for the whole section, with columns side by side and each column's items
    ''' stacked. The block is as tall as the tallest column, so the section is never split across
    ''' pages.
    ''' </summary>
    Friend Overrides Function Layout(context As LayoutContext) As List(Of LayoutBlock)
      Dim canvas = context.Canvas
      ' Example: page width 500, two columns with caption 80, one with InfoWidth 100 and one open.
      ' That gives fixed 260, open 1, rest 240 and scale 1. If fixed were 600, rest would be
      ' raised to 40 and scale would be 500/640, about 0.78. With no open columns rest is 0.
      Dim fixedWidth = _columns.Sum(Function(c) c.CaptionWidth + If(c.InfoWidth, 0))
      Dim open = _columns.Where(Function(c) Not c.InfoWidth.HasValue).Count()
      Dim rest = If(open > 0, Math.Max(40, (context.Width - fixedWidth) / open), 0)
      ' Columns wider in all than the page are scaled down together.
      Dim scale = Math.Min(1, context.Width / Math.Max(1, fixedWidth + rest * open))
      Dim font As New ReportFont(9)
      Dim bold As New ReportFont(9, True)
      ' One line height, taken from the plain size 9 font, is used for both plain and bold lines.
      Dim lineHeight = canvas.LineHeight(font)
      Dim draws As New List(Of Action(Of IReportCanvas, Double, Double))
      Dim height As Double = 0
      Dim cx As Double = 0
      For Each column In _columns
        Dim colX = cx
        Dim infoWidth = If(column.InfoWidth, rest) * scale
        Dim cy As Double = 0
        For Each item In column.Items
          Dim infoFont = If(item.BoldInfo, bold, font)
          Dim valueLines = If(item.Wrap, WrapText(canvas, If(item.Value, ""), infoFont, Math.Max(1, infoWidth - 2 * CellPadding)), New List(Of String) From {If(item.Value, "")})
          Dim captionLines = WrapText(canvas, If(item.Caption, ""), bold, Math.Max(1, column.CaptionWidth * scale - 2 * CellPadding))
          ' Row height is the larger of the minimum row height and the taller of the caption and
          ' value text plus padding.
          Dim rowHeight = Math.Max(_rowHeight, Math.Max(valueLines.Count, captionLines.Count) * lineHeight + 2 * CellPadding)
          Dim itemY = cy
          ' These copies fix this row's values for the closure, which runs only when the page is
          ' drawn.
          Dim it = item
          Dim captionWidth = column.CaptionWidth * scale
          Dim inner = _innerBorder
          draws.Add(Sub(c, x, y)
                      If it.CaptionBackColor.HasValue Then c.FillRectangle(it.CaptionBackColor.Value, x + colX, y + itemY, captionWidth, rowHeight)
                      If it.BackColor.HasValue Then c.FillRectangle(it.BackColor.Value, x + colX + captionWidth, y + itemY, infoWidth, rowHeight)
                      ' A zero caption width skips the caption, giving a value-only column.
                      If captionWidth > 0 Then DrawLines(c, captionLines, bold, If(it.CaptionTextColor, Color.Black), x + colX + CellPadding, y + itemY + CellPadding, captionWidth - 2 * CellPadding, AlignmentH.Left)
                      DrawLines(c, valueLines, infoFont, If(it.TextColor, Color.Black), x + colX + captionWidth + CellPadding, y + itemY + CellPadding, infoWidth - 2 * CellPadding, AlignmentH.Left)
                      ' When an inner border is set, each caption/value row gets its own box.
                      If inner <> BorderType.None Then DrawBorder(c, AbstractBorderType.Outer, x + colX, y + itemY, captionWidth + infoWidth, rowHeight)
                    End Sub)
          cy += rowHeight
        Next
        ' The section height follows the tallest column.
        height = Math.Max(height, cy)
        ' The next column starts after this one's scaled caption and value widths.
        cx += column.CaptionWidth * scale + infoWidth
      Next
      Dim totalWidth = cx
      ' The whole block is outlined when drawOutline is set or any outer border is chosen.
      Dim outline = _drawOutline OrElse _outerBorder <> BorderType.None
      Return New List(Of LayoutBlock) From {
        New LayoutBlock(height, Sub(c, x, y)
                                  For Each d In draws
                                    d(c, x, y)
                                  Next
                                  If outline Then DrawBorder(c, AbstractBorderType.Outer, x, y, totalWidth, height)
                                End Sub)}
    End Function

    ''' <summary>
    ''' Gives one row per item position, with a caption cell and a value cell for each column. A
    ''' column with fewer items gives empty cells there, so later columns stay aligned.
    ''' </summary>
    Friend Overrides Function Export() As List(Of ExportRow)
      Dim rows As New List(Of ExportRow)
      ' With no columns there are no rows.
      Dim count = If(_columns.Count = 0, 0, _columns.Max(Function(c) c.Items.Count))
      For i = 0 To count - 1
        Dim row As New ExportRow
        For Each column In _columns
          Dim item = If(i < column.Items.Count, column.Items(i), Nothing)
          row.Add(New ExportCell(item?.Caption, True))
          row.Add(New ExportCell(item?.Value, If(item?.BoldInfo, False)))
        Next
        rows.Add(row)
      Next
      Return rows
    End Function

  End Class

  ''' <summary>
  ''' A pie chart of a value field by a label field, with a legend of labels, values and shares.
  ''' Slices take their colour from a traffic-light key (1 green, 2 amber, 3 red) or a palette.
  ''' </summary>
  Public Class PieChartSection
    Inherits ReportSection

    ''' <summary>
    ''' Requested chart size; Layout shrinks it to fit the page but never enlarges it.
    ''' </summary>
    Private ReadOnly _width As Double
    Private ReadOnly _height As Double
    Private ReadOnly _data As DataTable
    Private ReadOnly _valueField As String
    Private ReadOnly _labelField As String
    Private ReadOnly _colourKeyField As String
    ''' <summary>
    ''' Only None is tested. Any other position draws the legend at the left.
    ''' </summary>
    Private ReadOnly _legendPosition As GraphItemPosition
    Private ReadOnly _title As String

    ''' <summary>
    ''' Colours cycle by slice position, so the ninth slice takes the first colour again.
    ''' </summary>
    Private Shared ReadOnly _palette As Color() = {Color.SteelBlue, Color.Goldenrod, Color.SeaGreen, Color.IndianRed, Color.SlateGray, Color.MediumPurple, Color.Peru, Color.CadetBlue}

    Public Sub New(pageType As PageType, width As Integer, height As Integer, data As DataTable, valueField As String, labelField As String,
                   Optional colourKeyField As String = Nothing, Optional titlePosition As GraphItemPosition = GraphItemPosition.Center,
                   Optional title As String = Nothing, Optional legendPosition As GraphItemPosition = GraphItemPosition.Left)
      MyBase.New(pageType)
      _width = width
      _height = height
      _data = data
      _valueField = valueField
      _labelField = labelField
      _colourKeyField = colourKeyField
      _legendPosition = legendPosition
      _title = title
    End Sub

    ''' <summary>
    ''' Gives one slice per data row in table order, or an empty list without data. A non-numeric
    ''' value counts as 0, and the label is formatted by ValueFormatter.
    ''' </summary>
    Private Function Slices() As List(Of (Label As String, Value As Double, Color As Color))
      Dim list As New List(Of (Label As String, Value As Double, Color As Color))
      If _data Is Nothing Then Return list
      For Each row As DataRow In _data.Rows
        Dim v = row(_valueField)
        Dim value = If(IsNumeric(v), CDbl(v), 0)
        ' The palette colour is picked by position before any key can override it.
        Dim colour = _palette(list.Count Mod _palette.Length)
        ' Key values 1, 2 and 3 replace the palette colour. Any other number, a non-numeric key or
        ' a missing key column keeps the palette colour.
        If _colourKeyField IsNot Nothing AndAlso _data.Columns.Contains(_colourKeyField) AndAlso IsNumeric(row(_colourKeyField)) Then
          Select Case CInt(row(_colourKeyField))
            Case 1 : colour = Color.ForestGreen
            Case 2 : colour = Color.Orange
            Case 3 : colour = Color.Firebrick
          End Select
        End If
        list.Add((ValueFormatter.FormatValue(row(_labelField)), value, colour))
      Next
      Return list
    End Function

    Friend Overrides Function Layout(context As LayoutContext) As List(Of LayoutBlock)
      ' The scale fits both the page width and 90% of the content height, capped at 1. For
      ' example, 600 wide on a 500 wide page gives about 0.83.
      Dim scale = Math.Min(1, Math.Min(context.Width / _width, context.PageContentHeight * 0.9 / _height))
      Dim w = _width * scale
      Dim h = _height * scale
      Dim slices = Me.Slices()
      Dim total = slices.Sum(Function(s) s.Value)
      ' The legend is at most 220 wide or a third of the chart width, and 0 when it is turned off.
      Dim legendWidth = If(_legendPosition = GraphItemPosition.None, 0, Math.Min(220, w / 3))
      Dim title = _title
      Return New List(Of LayoutBlock) From {
        New LayoutBlock(h, Sub(c, x, y)
                             Dim font As New ReportFont(9)
                             Dim ty = y
                             If Not String.IsNullOrEmpty(title) Then
                               DrawLines(c, {title}, New ReportFont(11, True), Color.Black, x, y, w, AlignmentH.Center)
                               ' A title pushes the legend and pie 16 down.
                               ty += 16
                             End If
                             ' The legend starts 10 below the title line, one entry per slice,
                             ' each with an 8 by 8 colour square.
                             Dim ly = ty + 10
                             For Each s In slices
                               c.FillRectangle(s.Color, x, ly + 2, 8, 8)
                               ' Example: values 30 and 10 give shares of 75% and 25%. A zero
                               ' total shows 0% instead of dividing by zero.
                               Dim share = If(total > 0, s.Value / total, 0)
                               DrawLines(c, {$"{s.Label}: {s.Value:n0} ({share:p0})"}, font, Color.Black, x + 12, ly, legendWidth - 12, AlignmentH.Left)
                               ly += c.LineHeight(font) + 2
                             Next
                             ' The pie takes the smaller of the width right of the legend and the
                             ' height under the title, less 10, so it stays round.
                             Dim size = Math.Min(w - legendWidth - 10, h - (ty - y) - 10)
                             ' The pie is centred horizontally in the space right of the legend.
                             Dim px = x + legendWidth + (w - legendWidth - size) / 2
                             ' The first slice starts at -90 degrees, and each later slice starts
                             ' where the previous one ended.
                             Dim angle = -90.0
                             For Each s In slices
                               ' Zero and negative values are skipped, so they take no angle.
                               ' Example: values 30 and 10 with total 40 sweep 270 and 90 degrees.
                               If total <= 0 OrElse s.Value <= 0 Then Continue For
                               Dim sweep = 360 * s.Value / total
                               c.FillPie(s.Color, px, ty + 5, size, size, angle, sweep)
                               angle += sweep
                             Next
                           End Sub)}
    End Function

    Friend Overrides Function Export() As List(Of ExportRow)
      ' One row per slice with its label and raw value, including slices that the pie skips.
      Return Slices().Select(Function(s) New ExportRow From {New ExportCell(s.Label), New ExportCell(s.Value)}).ToList()
    End Function

  End Class

End Namespace
