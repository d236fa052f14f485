Namespace Sections

  ''' <summary>
  ''' Base of every section: lays itself out in blocks for the page renderers and gives its rows to
  ''' the Excel and Word writers.
  ''' </summary>
  Public MustInherit Class ReportSection
    Implements IReportSection

    Protected ReadOnly _pageType As PageType

    Protected Sub New(pageType As PageType)
      _pageType = If(pageType, PageTypes.A4_Portrait)
    End Sub

    ''' <summary>The space left after the section.</summary>
    Friend Property SpacerAfter As SpacerType = SpacerType.Small

    ''' <summary>
    ''' The section itself, for callers that add it from inside a With block.
    ''' </summary>
    Public ReadOnly Property Self As ReportSection
      Get
        Return Me
      End Get
    End Property

    Friend MustOverride Function Layout(context As LayoutContext) As List(Of LayoutBlock)

    Friend MustOverride Function Export() As List(Of ExportRow)

  End Class

  ''' <summary>
  ''' A row of cells as the Excel and Word writers take it.
  ''' </summary>
  Friend Class ExportRow
    Inherits List(Of ExportCell)
    Public IsHeader As Boolean
  End Class

  Friend Class ExportCell
    Public Value As Object
    ''' <summary>Excel number format, or Nothing.</summary>
    Public NumberFormat As String
    Public Bold As Boolean
    Public Alignment As AlignmentH
    Public Width As Double

    Public Sub New(value As Object, Optional bold As Boolean = False)
      Me.Value = value
      Me.Bold = bold
    End Sub
  End Class

  ''' <summary>
  ''' Turns values into the text a report shows, and .NET format strings into Excel number formats.
  ''' </summary>
  Public Module ValueFormatter

    Private Function IsNull(value As Object) As Boolean
      Return value Is Nothing OrElse TypeOf value Is DBNull
    End Function

    ''' <summary>
    ''' Text of a value: Yes/No or True/False for Boolean columns, the composite format string
    ''' (e.g. "{0:n0}", "{0:dd MMM yyyy}") where given, dates as "dd MMM yyyy" (with the time
    ''' when it has one), anything else as it is.
    ''' </summary>
    Public Function FormatValue(value As Object, Optional format As String = Nothing, Optional columnType As ColumnType = ColumnType.Text) As String
      If IsNull(value) Then Return ""
      If columnType = ColumnType.Boolean OrElse columnType = ColumnType.TrueFalse Then
        Dim b As Boolean
        If TypeOf value Is Boolean Then
          b = CBool(value)
        ElseIf IsNumeric(value) Then
          b = CDbl(value) <> 0
        ElseIf Not Boolean.TryParse(value.ToString(), b) Then
          Return value.ToString()
        End If
        If columnType = ColumnType.TrueFalse Then Return If(b, "True", "False")
        Return If(b, "Yes", "No")
      End If
      If Not String.IsNullOrEmpty(format) Then
        If Not format.Contains("{") Then format = "{0:" & format & "}"
        Return String.Format(format, value)
      End If
      If TypeOf value Is Date Then
        Dim d = CDate(value)
        Return If(d.TimeOfDay = TimeSpan.Zero, d.ToString("dd MMM yyyy"), d.ToString("dd MMM yyyy HH:mm"))
      End If
      Return value.ToString()
    End Function

    ''' <summary>
    ''' Formats text that holds a number or a date (as report paragraphs pass them) with a
    ''' composite format string; text that is neither is returned as it is.
    ''' </summary>
    Public Function FormatText(text As String, format As String) As String
      If String.IsNullOrEmpty(text) OrElse String.IsNullOrEmpty(format) Then Return text
      Dim number As Decimal
      If Decimal.TryParse(text, number) Then Return FormatValue(number, format)
      Dim d As Date
      If Date.TryParse(text, d) Then Return FormatValue(d, format)
      Return text
    End Function

    ''' <summary>
    ''' The Excel number format for a .NET format string: "{0:n2}" gives "#,##0.00", "{0:f0}" "0",
    ''' "{0:p1}" "0.0%", "{0:dd MMM yyyy HH:mm}" "dd mmm yyyy hh:mm"; custom number formats
    ''' ("###,0.00") stay as they are.
    ''' </summary>
    Public Function ToExcelFormat(format As String) As String
      If String.IsNullOrEmpty(format) Then Return Nothing
      Dim inner = format
      Dim m = Text.RegularExpressions.Regex.Match(format, "\{0:([^}]*)\}")
      If m.Success Then inner = m.Groups(1).Value Else If format.Contains("{") Then Return Nothing
      Dim standard = Text.RegularExpressions.Regex.Match(inner, "^([nNfFpPcCdD])(\d*)$")
      If standard.Success Then
        Dim digits = If(standard.Groups(2).Value = "", 2, CInt(standard.Groups(2).Value))
        Dim decimals = If(digits > 0, "." & New String("0"c, digits), "")
        Select Case Char.ToLower(standard.Groups(1).Value(0))
          Case "n"c : Return "#,##0" & decimals
          Case "f"c : Return "0" & decimals
          Case "p"c : Return "0" & If(standard.Groups(2).Value = "", ".00", decimals) & "%"
          Case "c"c : Return "#,##0" & decimals
          Case "d"c : Return If(digits > 0 AndAlso standard.Groups(2).Value <> "", New String("0"c, digits), "0")
        End Select
      End If
      If inner.IndexOfAny("dMyHhms".ToCharArray()) >= 0 AndAlso inner.IndexOfAny("#0".ToCharArray()) < 0 Then
        ' Date and time: Excel writes months in lower case and hours without the 24-hour H.
        Return inner.Replace("M", "m").Replace("H", "h").Replace("tt", "AM/PM")
      End If
      Return inner
    End Function

  End Module

End Namespace
