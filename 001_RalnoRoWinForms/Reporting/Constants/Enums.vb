Namespace Constants

  ''' <summary>
  ''' Horizontal alignment of text in a section, cell or item.
  ''' </summary>
  Public Enum AlignmentH
    [Default] = 0
    Left = 1
    Tabled = Left
    Center = 2
    Centre = Center
    Centred = Center
    Right = 3
    Stretch = 4
  End Enum

  ''' <summary>
  ''' Vertical alignment of text in a cell or item.
  ''' </summary>
  Public Enum AlignmentV
    Top = 0
    Middle = 1
    Bottom = 2
  End Enum

  ''' <summary>
  ''' Which lines a section or grid draws; combined with Or. Outer draws the four sides, Inner the
  ''' lines between rows and columns of a grid.
  ''' </summary>
  <Flags>
  Public Enum AbstractBorderType
    None = 0
    NoBorder = None
    Top = 1
    Bottom = 2
    Line = Bottom
    Left = 4
    Right = 8
    InnerHorizontal = 16
    InnerVertical = 32
    Shading = 64
    TB = Top Or Bottom
    TopLeftRight = Top Or Left Or Right
    Outer = Top Or Bottom Or Left Or Right
    Outline = Outer
    OuterLine = Outer
    Box = Outer
    Border = Outer
    Borders_1 = Outer
    BoxBorderType = Outer
    Rectangle = Outer
    Rounded = Outer
    [Single] = Outer
    THIN = Outer
    Light = Outer
    Inner = InnerHorizontal Or InnerVertical
    Inner_MajorOnly = InnerVertical
    All = Outer Or Inner
    BoxAll = All
    BoxAndGridLines = All
    GRID = All
    FULL = All
    HorizontalLines = Top Or Bottom Or InnerHorizontal
    HorizontalLinesOnlyWithHeadersAndFooters = HorizontalLines
    TiteHeadingAndBody = Outer Or Shading
    ShadingOnly = Shading
  End Enum

  ''' <summary>
  ''' Lines of a list section; added together (All + Inner).
  ''' </summary>
  <Flags>
  Public Enum BorderType
    None = 0
    Outline = 1
    Inner = 2
    All = 4
  End Enum

  ''' <summary>
  ''' Sides of a text section's border, with the values of AbstractBorderType.
  ''' </summary>
  <Flags>
  Public Enum BorderTypes
    None = AbstractBorderType.None
    Top = AbstractBorderType.Top
    Bottom = AbstractBorderType.Bottom
    Left = AbstractBorderType.Left
    Right = AbstractBorderType.Right
    All = AbstractBorderType.Outer
  End Enum

  ''' <summary>
  ''' How a grid column shows its values.
  ''' </summary>
  Public Enum ColumnType
    Text = 0
    [String] = Text
    TextBasic = Text
    StringData = Text
    _String = Text
    TextNoCtrl = Text
    LeftAligned = Text
    Number = 1
    Numeric = Number
    NumberData = Number
    [Integer] = 2
    _Integer = [Integer]
    [Decimal] = 3
    Decimal2 = [Decimal]
    ''' <summary>Yes / No.</summary>
    [Boolean] = 4
    YesNo = [Boolean]
    _YesNo = [Boolean]
    Boolean_YesNo = [Boolean]
    bit = [Boolean]
    ''' <summary>True / False.</summary>
    TrueFalse = 5
  End Enum

  ''' <summary>
  ''' What a grid column shows in the summary row. Group columns take no summary.
  ''' </summary>
  Public Enum ColumnSummaryType
    None = 0
    Sum = 1
    Summation = Sum
    Itemised = Sum
    Count = 2
    Group = 3
  End Enum

  ''' <summary>
  ''' The space left after a section (see SpacerHeight).
  ''' </summary>
  Public Enum SpacerType
    None = 0
    No = None
    NoBorder = None
    Empty = None
    fixed = None
    Small = 1
    Narrow = Small
    Simple = Small
    [Single] = Small
    OneSpace = Small
    Bottom = Small
    BottomOnly = Small
    After = Small
    HorizontalSingle = Small
    Normal = 2
    Standard = Normal
    OneLine = Normal
    NewLine = Normal
    Line = Normal
    LineSpacer = Normal
    Spacer_1_Line = Normal
    VerticalSpacer1 = Normal
    Vertical = Normal
    Blank = Normal
    Section = Normal
    BetweenSection = Normal
    _0200_Points = Normal
    Medium = 3
    Large = 4
    DoubleSpace = Large
    TwoSpace = Large
    twiceRowHeight = Large
  End Enum

  ''' <summary>
  ''' Where a chart puts its title or legend.
  ''' </summary>
  Public Enum GraphItemPosition
    None = 0
    Left = 1
    Center = 2
    Right = 3
    Top = 4
    Bottom = 5
  End Enum

  ''' <summary>
  ''' Column widths (points) shared by the Excel reports.
  ''' </summary>
  Public Enum ReportDefaultWidths
    InBatch = 60
    NumberOfProjects = 60
    MonetaryTitles = 90
    ATO_ID = 90
    DateTime = 120
    CreatedOn = 120
    TaxReturnStatus = 120
  End Enum

  Public Enum UniversalDefaultWidths
    YesNo = 60
    Office = 90
    PersonName = 150
    Project = 200
    Email = 200
  End Enum

  Public Module SpacerHeights

    ''' <summary>
    ''' Points of space that a spacer type leaves.
    ''' </summary>
    Public Function SpacerHeight(spacer As SpacerType) As Double
      Select Case spacer
        Case SpacerType.None : Return 0
        Case SpacerType.Small : Return 4
        Case SpacerType.Normal : Return 10
        Case SpacerType.Medium : Return 15
        Case Else : Return 20
      End Select
    End Function

  End Module

End Namespace
