Namespace Rendering

  ''' <summary>
  ''' A report: its page type, its data and the sections added in order, with an optional page
  ''' header and footer. ReportHelper renders it as PDF, page images, Excel or Word.
  ''' </summary>
  Public Class RalnoRoReport

    Private ReadOnly _sections As New List(Of ReportSection)

    Public ReadOnly Property PageType As PageType
    Public ReadOnly Property Data As DataTable
    Public ReadOnly Property Header As HeaderProperties
    Public ReadOnly Property Footer As FooterProperties

    Public ReadOnly Property Sections As IReadOnlyList(Of IReportSection)
      Get
        Return _sections
      End Get
    End Property

    Friend ReadOnly Property ReportSections As List(Of ReportSection)
      Get
        Return _sections
      End Get
    End Property

    Public Sub New(pageType As PageType, Optional data As DataTable = Nothing)
      Me.PageType = If(pageType, PageTypes.A4_Portrait)
      Me.Data = data
    End Sub

#Region "Sections"

    ''' <summary>
    ''' Adds a section with the space to leave after it. reportSection is another name callers give
    ''' section.
    ''' </summary>
    Public Sub AddSection(Optional section As IReportSection = Nothing, Optional spacer As SpacerType? = Nothing, Optional reportSection As IReportSection = Nothing)
      Dim s = TryCast(If(section, reportSection), ReportSection)
      If s Is Nothing Then Throw New ArgumentException("The section is not a report section.", NameOf(section))
      If spacer.HasValue Then s.SpacerAfter = spacer.Value
      _sections.Add(s)
    End Sub

    ''' <summary>
    ''' Adds a line of text: a title (bold, coloured, on a background, with a border) or a note.
    ''' isSectionTitle also makes a PDF bookmark; the spacers leave a line before and after. The
    ''' named parameters after spacerType are other names callers give the same settings.
    ''' </summary>
    Public Sub AddTextSection(Optional text As String = Nothing,
                              Optional width As Integer? = Nothing,
                              Optional alignmentH As AlignmentH = AlignmentH.Left,
                              Optional border As AbstractBorderType = AbstractBorderType.None,
                              Optional isBold As Boolean = False,
                              Optional italic As Boolean = False,
                              Optional fontSize As Double? = Nothing,
                              Optional fontColor As Color? = Nothing,
                              Optional backgroundColor As Color? = Nothing,
                              Optional isSectionTitle As Boolean = False,
                              Optional includeFrontSpacer As Boolean = False,
                              Optional includeBackSpacer As Boolean = False,
                              Optional indent As Integer = 0,
                              Optional o14 As Object = Nothing,
                              Optional spacerType As SpacerType = SpacerType.Small,
                              Optional caption As String = Nothing, Optional sText As String = Nothing,
                              Optional textAlign As AlignmentH? = Nothing, Optional alignment As AlignmentH? = Nothing,
                              Optional borderType As AbstractBorderType? = Nothing, Optional bDrawBorderAndFill As Boolean = False,
                              Optional bold As Boolean = False, Optional boldText As Boolean = False, Optional isBoldFont As Boolean = False,
                              Optional italics As Boolean = False, Optional underline As Boolean = False,
                              Optional fontColour As Color? = Nothing, Optional color As Color? = Nothing,
                              Optional foreColor As Color? = Nothing, Optional colorOfText As Color? = Nothing,
                              Optional backgroundColour As Color? = Nothing, Optional background As Color? = Nothing,
                              Optional bgColor As Color? = Nothing, Optional colorOfBackground As Color? = Nothing,
                              Optional useBackgroundColour As Boolean = True,
                              Optional spacingType As SpacerType? = Nothing, Optional spacerHeight As Integer? = Nothing)
      Dim section As New TextSection(PageType) With {
        .Text = If(If(text, If(caption, sText)), ""),
        .Width = width,
        .AlignmentH = If(textAlign, If(alignment, alignmentH)),
        .Border = If(borderType, If(bDrawBorderAndFill, AbstractBorderType.Outer, border)),
        .Font = New ReportFont(If(fontSize, 9), isBold OrElse bold OrElse boldText OrElse isBoldFont, italic OrElse italics, underline),
        .ForeColor = If(fontColor, If(fontColour, If(color, If(foreColor, colorOfText)))),
        .BackColor = If(useBackgroundColour, If(backgroundColor, If(backgroundColour, If(background, If(bgColor, colorOfBackground)))), Nothing),
        .IsSectionTitle = isSectionTitle,
        .FrontSpace = If(includeFrontSpacer, 10, 0),
        .BackSpace = If(includeBackSpacer, 10, 0),
        .Indent = indent,
        .SpacerAfter = If(spacingType, spacerType)
      }
      If spacerHeight.HasValue AndAlso spacerHeight.Value = 0 Then section.SpacerAfter = Constants.SpacerType.None
      _sections.Add(section)
    End Sub

    ''' <summary>
    ''' Adds empty space: linesOfSpace lines, or height points; newPage starts a new page instead.
    ''' </summary>
    Public Sub AddVerticalSpacerSection(Optional linesOfSpace As Integer = 1, Optional height As Integer? = Nothing, Optional newPage As Boolean = False, Optional addThisPageCount As Integer? = Nothing)
      Dim lines = If(addThisPageCount, linesOfSpace)
      _sections.Add(New SpacerSection(PageType) With {.Height = If(newPage, 0, If(height, lines * 12)), .PageBreak = newPage})
    End Sub

    ''' <summary>
    ''' Adds a horizontal rule between blocks.
    ''' </summary>
    Public Sub AddVerticalLineSection()
      _sections.Add(New SpacerSection(PageType) With {.Height = 8, .DrawLine = True})
    End Sub

    ''' <summary>
    ''' Adds a PDF bookmark (outline entry) at this place.
    ''' </summary>
    Public Sub AddBookmarkSection(title As String)
      _sections.Add(New SpacerSection(PageType) With {.Bookmark = title})
    End Sub

    Public Sub AddHeaderSection(header As HeaderProperties)
      _Header = header
    End Sub

    Public Sub AddFooterSection(footer As FooterProperties)
      _Footer = footer
    End Sub

#End Region

  End Class

End Namespace
