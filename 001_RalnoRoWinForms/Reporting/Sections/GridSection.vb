Namespace Sections

  ''' <summary>
  ''' A column of a grid section.
  ''' </summary>
  Public Class DisplayColumn

    ''' <summary>
    ''' Name of the DataTable column whose value each row shows; Value returns Nothing when the
    ''' table has no such column, so a wrong name gives blank cells rather than an error.
    ''' </summary>
    Public Property FieldName As String
    Public Property ColumnType As ColumnType
    Public Property SummaryType As ColumnSummaryType
    Public Property AlignmentH As AlignmentH
    Public Property HeaderText As String
    Public Property SubHeaderText As String
    ''' <summary>Width in points; Nothing takes the default.</summary>
    Public Property Width As Integer?
    ''' <summary>Composite .NET format string, e.g. "{0:n0}".</summary>
    Public Property DataFormatString As String

    ''' <summary>
    ''' Used for a column whose Width is Nothing, both in the laid-out page (before any scaling) and
    ''' as the exported cell width.
    ''' </summary>
    Public Const DEFAULT_WIDTH As Integer = 90

    ''' <summary>
    ''' The alignment used: as given, else numbers to the right, Yes/No centred, text to the left.
    ''' </summary>
    Public ReadOnly Property EffectiveAlignment As AlignmentH
      Get
        ' Only an explicit Left, Center or Right wins; any other AlignmentH value, such as the
        ' Default that AddColumn passes when none is given, falls through to the choice by column
        ' type.
        Select Case AlignmentH
          Case AlignmentH.Left, AlignmentH.Center, AlignmentH.Right : Return AlignmentH
        End Select
        ' Example: a Decimal column with AlignmentH.Default is drawn right-aligned, a TrueFalse
        ' column centred, and a Text or Date column left-aligned.
        Select Case ColumnType
          Case ColumnType.Number, ColumnType.Integer, ColumnType.Decimal : Return AlignmentH.Right
          Case ColumnType.Boolean, ColumnType.TrueFalse : Return AlignmentH.Center
        End Select
        Return AlignmentH.Left
      End Get
    End Property

    ''' <summary>
    ''' Gives the cell text both for data cells and for Sum summaries, so a column's
    ''' DataFormatString also shapes its total.
    ''' </summary>
    Public Function FormatValue(value As Object) As String
      Return ValueFormatter.FormatValue(value, DataFormatString, ColumnType)
    End Function

  End Class

  ''' <summary>
  ''' A table of a DataTable's rows in the columns added. Rows break across pages, the column
  ''' captions repeat at the top of each page, and a summary row (SummaryLabel, column sums and
  ''' counts) closes the table when a column asks for one. Columns wider in all than the page are
  ''' scaled down to fit.
  ''' </summary>
  Public Class GridSection
    Inherits ReportSection

    ''' <summary>
    ''' May be Nothing; then the grid has only its caption row, and the summary row shows just the
    ''' label.
    ''' </summary>
    Private ReadOnly _data As DataTable
    ''' <summary>
    ''' A flag set. RowBlock tests InnerVertical and InnerHorizontal separately and masks the rest
    ''' with Outer.
    ''' </summary>
    Private ReadOnly _border As AbstractBorderType
    Private ReadOnly _fontSize As Double
    Private ReadOnly _summaryLabel As String
    Private ReadOnly _repeatColumnCaptions As Boolean
    ''' <summary>
    ''' Order matters: texts, widths and cells are matched to columns by index throughout layout and
    ''' export.
    ''' </summary>
    Private ReadOnly _columns As New List(Of DisplayColumn)

    Public ReadOnly Property Columns As List(Of DisplayColumn)
      Get
        Return _columns
      End Get
    End Property

    Public ReadOnly Property Data As DataTable
      Get
        Return _data
      End Get
    End Property

    ''' <param name="border">Lines drawn: Outer, Inner (between rows and columns) or both.</param>
    ''' <param name="fontSize">Font size of the cells; 8 when not given.</param>
    ''' <param name="summaryLabel">Caption of the summary row ("Total").</param>
    ''' <remarks>totalText and summaryRowLabel are other names callers give summaryLabel;
    ''' repeatColumnHeaderRows / repeatColumnCaptions turn the repeated captions off.</remarks>
    Public Sub New(pageType As PageType,
                   data As DataTable,
                   Optional border As AbstractBorderType = AbstractBorderType.All,
                   Optional handleSorting As Boolean = False,
                   Optional fontSize As Integer = 8,
                   Optional showRowTotals As Boolean = False,
                   Optional o7 As Object = Nothing,
                   Optional b8 As Boolean = False,
                   Optional b9 As Boolean = False,
                   Optional summaryLabel As String = Nothing,
                   Optional o11 As Object = Nothing,
                   Optional o12 As Object = Nothing,
                   Optional o13 As Object = Nothing,
                   Optional b14 As Boolean = False,
                   Optional o15 As Object = Nothing,
                   Optional b16 As Boolean = False,
                   Optional b17 As Boolean = False,
                   Optional totalText As String = Nothing,
                   Optional summaryRowLabel As String = Nothing,
                   Optional repeatColumnHeaderRows As Object = Nothing,
                   Optional repeatColumnCaptions As Object = Nothing)
      MyBase.New(pageType)
      _data = data
      _border = border
      ' Zero or a negative size falls back to 8.
      _fontSize = If(fontSize > 0, fontSize, 8)
      ' The first name given wins, in the order summaryLabel, totalText, summaryRowLabel; "Total"
      ' is used when none is given.
      _summaryLabel = If(summaryLabel, If(totalText, If(summaryRowLabel, "Total")))
      ' repeatColumnCaptions is checked before repeatColumnHeaderRows.
      Dim repeat = If(repeatColumnCaptions, repeatColumnHeaderRows)
      ' Captions repeat unless the chosen value is a Boolean False; Nothing or a value of any
      ' other type leaves repetition on.
      _repeatColumnCaptions = repeat Is Nothing OrElse Not (TypeOf repeat Is Boolean) OrElse CBool(repeat)
    End Sub

    ''' <summary>
    ''' Adds a column showing fieldName. The parameters after dataFormatString are unused places
    ''' callers pass; the named ones at the end are other names callers give the same settings.
    ''' </summary>
    Public Function AddColumn(fieldName As String,
                              Optional columnType As ColumnType = ColumnType.Text,
                              Optional summaryType As ColumnSummaryType = ColumnSummaryType.None,
                              Optional alignmentH As AlignmentH = AlignmentH.Default,
                              Optional headerText As String = Nothing,
                              Optional subHeaderText As String = Nothing,
                              Optional o7 As Object = Nothing,
                              Optional width As Integer? = Nothing,
                              Optional o9 As Object = Nothing,
                              Optional o10 As Object = Nothing,
                              Optional dataFormatString As String = Nothing,
                              Optional b12 As Boolean = False, Optional b13 As Boolean = False, Optional b14 As Boolean = False,
                              Optional o15 As Object = Nothing, Optional o16 As Object = Nothing, Optional o17 As Object = Nothing,
                              Optional o18 As Object = Nothing, Optional o19 As Object = Nothing,
                              Optional b20 As Boolean = False, Optional b21 As Boolean = False, Optional b22 As Boolean = False,
                              Optional fieldWidth As Integer? = Nothing, Optional columnWidth As Integer? = Nothing,
                              Optional columnTitle As String = Nothing, Optional fieldHeading As String = Nothing,
                              Optional headingName As String = Nothing, Optional header As String = Nothing,
                              Optional caption As String = Nothing,
                              Optional cellContentAlign As AlignmentH? = Nothing, Optional justification As AlignmentH? = Nothing,
                              Optional alignment As AlignmentH? = Nothing,
                              Optional fieldFormat As String = Nothing, Optional formatString As String = Nothing,
                              Optional dataFormat As String = Nothing, Optional randomFormatString As String = Nothing,
                              Optional format As String = Nothing, Optional columnFormat As String = Nothing) As DisplayColumn
      ' When a setting is passed under several names, the first non-Nothing in each If chain wins,
      ' e.g. cellContentAlign over justification over alignment over alignmentH. The caption falls
      ' back to fieldName.
      Dim column As New DisplayColumn With {
        .FieldName = fieldName,
        .ColumnType = columnType,
        .SummaryType = summaryType,
        .AlignmentH = If(cellContentAlign, If(justification, If(alignment, alignmentH))),
        .HeaderText = If(headerText, If(columnTitle, If(fieldHeading, If(headingName, If(header, If(caption, fieldName)))))),
        .SubHeaderText = subHeaderText,
        .Width = If(width, If(fieldWidth, columnWidth)),
        .DataFormatString = If(dataFormatString, If(fieldFormat, If(formatString, If(dataFormat, If(randomFormatString, If(format, columnFormat))))))
      }
      _columns.Add(column)
      ' The column is returned so callers can still change its settings after adding it.
      Return column
    End Function

#Region "Values"

    Private ReadOnly Property HasSummary As Boolean
      Get
        ' Only Sum and Count produce a summary row; any other SummaryType leaves the table without
        ' one.
        Return _columns.Any(Function(c) c.SummaryType = ColumnSummaryType.Sum OrElse c.SummaryType = ColumnSummaryType.Count)
      End Get
    End Property

    Private Function Value(row As DataRow, column As DisplayColumn) As Object
      ' Guards against a missing table or field. The value returned otherwise can still be DBNull,
      ' which callers check for.
      If _data Is Nothing OrElse Not _data.Columns.Contains(column.FieldName) Then Return Nothing
      Return row(column.FieldName)
    End Function

    ''' <summary>
    ''' The summary of a column: the sum of its numbers, the count of its filled cells, or Nothing.
    ''' </summary>
    Friend Function Summary(column As DisplayColumn) As Object
      If _data Is Nothing Then Return Nothing
      ' Empty cells (Nothing or DBNull) are dropped here, so Count counts filled cells of any
      ' type.
      Dim values = _data.Rows.Cast(Of DataRow).Select(Function(r) Value(r, column)).Where(Function(v) v IsNot Nothing AndAlso Not TypeOf v Is DBNull).ToList()
      Select Case column.SummaryType
        ' Non-numeric values are skipped. Example: 3, "x", 4.5 and DBNull give a Sum of 7.5 and a
        ' Count of 3. An empty table sums to 0 rather than Nothing, so the column still shows a
        ' total.
        Case ColumnSummaryType.Sum : Return values.Where(Function(v) IsNumeric(v)).Sum(Function(v) CDec(v))
        Case ColumnSummaryType.Count : Return values.Count
      End Select
      Return Nothing
    End Function

    ''' <summary>
    ''' The text of each cell of the summary row: the label in the first column that has no
    ''' summary of its own, then the sums and counts.
    ''' </summary>
    Friend Function SummaryTexts() As List(Of String)
      Dim texts As New List(Of String)
      Dim labelPlaced = False
      ' Example: columns Name (None), Qty (Sum) and Notes (None), with Qty totalling 12, give
      ' "Total", "12" and "". When every column has a summary, no label is placed.
      For Each column In _columns
        Dim s = Summary(column)
        If s IsNot Nothing Then
          ' Counts always use thousands separators; sums go through the column's own format.
          texts.Add(If(column.SummaryType = ColumnSummaryType.Count, CInt(s).ToString("n0"), column.FormatValue(s)))
        ElseIf Not labelPlaced Then
          texts.Add(_summaryLabel)
          labelPlaced = True
        Else
          texts.Add("")
        End If
      Next
      Return texts
    End Function

    ''' <summary>
    ''' Column widths in points: as given (90 by default), scaled down together when they are wider
    ''' than the space.
    ''' </summary>
    Friend Function ColumnWidths(available As Double) As List(Of Double)
      ' Example: widths of 90 (default), 90 and 200 total 380. With 300 points available, each is
      ' multiplied by 300/380, giving about 71.1, 71.1 and 157.9. Narrower tables are never
      ' widened.
      Dim widths = _columns.Select(Function(c) CDbl(If(c.Width, DisplayColumn.DEFAULT_WIDTH))).ToList()
      Dim total = widths.Sum()
      ' The total > 0 test avoids dividing by zero when every width is zero.
      If total > available AndAlso total > 0 Then widths = widths.Select(Function(w) w * available / total).ToList()
      Return widths
    End Function

#End Region

#Region "Layout"

    Private Function RowBlock(context As LayoutContext, texts As List(Of String), widths As List(Of Double), font As ReportFont, shade As Color?, isDataRow As Boolean) As LayoutBlock
      Dim canvas = context.Canvas
      Dim cells As New List(Of List(Of String))
      For i = 0 To _columns.Count - 1
        ' Each cell is wrapped to its column width less padding on both sides, with a floor of 1
        ' so very narrow columns still get a positive width. The texts list must have one entry
        ' per column.
        cells.Add(WrapText(canvas, texts(i), font, Math.Max(1, widths(i) - 2 * CellPadding)))
      Next
      Dim lineHeight = canvas.LineHeight(font)
      ' The row is as tall as its most-wrapped cell plus top and bottom padding. Example: a cell
      ' that wraps to three lines sets the height to 3 × lineHeight + 2 × CellPadding.
      Dim height = If(cells.Count = 0, 0, cells.Max(Function(c) c.Count)) * lineHeight + 2 * CellPadding
      ' Copied to a local so the drawing delegate captures it together with widths, height and
      ' cells, all measured once here.
      Dim border = _border
      Return New LayoutBlock(height,
        Sub(c, x, y)
          Dim total = widths.Sum()
          If shade.HasValue Then c.FillRectangle(shade.Value, x, y, total, height)
          Dim cx = x
          For i = 0 To _columns.Count - 1
            ' Caption rows keep right alignment but turn centred alignment into left, so headings
            ' of centred columns start at the cell's left edge.
            Dim align = If(isDataRow, _columns(i).EffectiveAlignment, If(_columns(i).EffectiveAlignment = AlignmentH.Right, AlignmentH.Right, AlignmentH.Left))
            DrawLines(c, cells(i), font, Color.Black, cx + CellPadding, y + CellPadding, widths(i) - 2 * CellPadding, align)
            ' Each vertical divider is drawn at the left edge of a column, skipping the first, so
            ' the outer edge is left to DrawBorder.
            If i > 0 AndAlso border.HasFlag(AbstractBorderType.InnerVertical) Then c.DrawLine(Color.Gray, 0.5, cx, y, cx, y + height)
            cx += widths(i)
          Next
          ' A rule under every row, header and summary included, separates the rows when
          ' InnerHorizontal is set.
          If border.HasFlag(AbstractBorderType.InnerHorizontal) Then c.DrawLine(Color.Gray, 0.5, x, y + height, x + total, y + height)
          DrawBorder(c, border And AbstractBorderType.Outer, x, y, total, height)
        End Sub)
    End Function

    Friend Overrides Function Layout(context As LayoutContext) As List(Of LayoutBlock)
      Dim blocks As New List(Of LayoutBlock)
      ' A grid without columns adds no blocks at all, not even the caption row.
      If _columns.Count = 0 Then Return blocks
      Dim widths = ColumnWidths(context.Width)
      Dim font As New ReportFont(_fontSize)
      Dim bold As New ReportFont(_fontSize, True)
      ' A sub-header goes on a second line of the caption cell.
      Dim captions = _columns.Select(Function(c) If(String.IsNullOrEmpty(c.SubHeaderText), c.HeaderText, c.HeaderText & vbLf & c.SubHeaderText)).ToList()
      Dim header = RowBlock(context, captions, widths, bold, Color.Gainsboro, False)
      blocks.Add(header)
      If _data IsNot Nothing Then
        For Each row As DataRow In _data.Rows
          Dim texts = _columns.Select(Function(c) c.FormatValue(Value(row, c))).ToList()
          Dim block = RowBlock(context, texts, widths, font, Nothing, True)
          ' Each data row is linked to the caption block so that the captions can be repeated when
          ' the row starts a new page; the summary row gets no such link.
          If _repeatColumnCaptions Then block.RepeatOnNewPage = header
          blocks.Add(block)
        Next
      End If
      ' The summary row is bold and lightly shaded, and is aligned like data so its sums line up
      ' with the numbers above.
      If HasSummary Then blocks.Add(RowBlock(context, SummaryTexts(), widths, bold, Color.WhiteSmoke, True))
      Return blocks
    End Function

#End Region

#Region "Export"

    Friend Overrides Function Export() As List(Of ExportRow)
      Dim rows As New List(Of ExportRow)
      Dim header As New ExportRow With {.IsHeader = True}
      For Each column In _columns
        ' Export widths are the given or default widths, without the page scaling that
        ' ColumnWidths applies.
        header.Add(New ExportCell(If(String.IsNullOrEmpty(column.SubHeaderText), column.HeaderText, column.HeaderText & vbLf & column.SubHeaderText), True) With {.Width = If(column.Width, DisplayColumn.DEFAULT_WIDTH), .Alignment = column.EffectiveAlignment})
      Next
      rows.Add(header)
      If _data IsNot Nothing Then
        For Each row As DataRow In _data.Rows
          Dim r As New ExportRow
          For Each column In _columns
            r.Add(ExportValue(column, Value(row, column)))
          Next
          rows.Add(r)
        Next
      End If
      If HasSummary Then
        Dim r As New ExportRow
        Dim labelPlaced = False
        For Each column In _columns
          Dim s = Summary(column)
          If s IsNot Nothing Then
            ' Summaries are exported as values with an Excel number format rather than as
            ' formatted text; counts always use "#,##0".
            r.Add(New ExportCell(s, True) With {.NumberFormat = If(column.SummaryType = ColumnSummaryType.Count, "#,##0", ValueFormatter.ToExcelFormat(column.DataFormatString)), .Alignment = AlignmentH.Right})
          Else
            ' Matches SummaryTexts: the label goes in the first column without a summary, and
            ' later ones get empty cells.
            r.Add(New ExportCell(If(labelPlaced, Nothing, _summaryLabel), True))
            labelPlaced = True
          End If
        Next
        rows.Add(r)
      End If
      Return rows
    End Function

    ''' <summary>
    ''' A cell keeps numbers and dates as values with an Excel format; Yes/No columns and text
    ''' formats give text.
    ''' </summary>
    Private Shared Function ExportValue(column As DisplayColumn, value As Object) As ExportCell
      Dim cell As New ExportCell(Nothing) With {.Alignment = column.EffectiveAlignment}
      ' An empty cell still keeps the column's alignment.
      If value Is Nothing OrElse TypeOf value Is DBNull Then Return cell
      ' Yes/No values become the same text the page shows, whether the column type or the value
      ' itself is Boolean.
      If column.ColumnType = ColumnType.Boolean OrElse column.ColumnType = ColumnType.TrueFalse OrElse TypeOf value Is Boolean Then
        cell.Value = column.FormatValue(value)
      ElseIf TypeOf value Is Date OrElse (IsNumeric(value) AndAlso Not TypeOf value Is String) Then
        cell.Value = value
        cell.NumberFormat = ValueFormatter.ToExcelFormat(column.DataFormatString)
        ' A date with no convertible format shows only the day when its time is midnight,
        ' otherwise the day plus hours and minutes.
        If cell.NumberFormat Is Nothing AndAlso TypeOf value Is Date Then cell.NumberFormat = If(CDate(value).TimeOfDay = TimeSpan.Zero, "dd mmm yyyy", "dd mmm yyyy hh:mm")
      Else
        cell.Value = column.FormatValue(value)
      End If
      Return cell
    End Function

#End Region

  End Class

End Namespace
