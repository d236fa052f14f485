Namespace Models

  ''' <summary>
  ''' The page header: a logo, a title and subtitle, and optional left and right text below them.
  ''' </summary>
  Public Class HeaderProperties

    ''' <summary>An Image or a Stream holding one.</summary>
    Public Property Logo As Object
    Public Property LogoScaleFactor As Decimal? = 1
    Public Property TitleText As String
    Public Property TitleFontSize As Double? = 13
    Public Property SubTitleText As String
    Public Property SubTitleFontSize As Double? = 10
    Public Property LeftText As String
    Public Property LeftFontSize As Double? = 9
    Public Property LeftColumnWidth As Integer? = 200
    Public Property RightText As String
    Public Property RightFontSize As Double? = 9
    Public Property HideSeparatorLine As Boolean
    Public Property IsFirstPageOnly As Boolean

  End Class

  ''' <summary>
  ''' The page footer: its text, the run date and time and the page number.
  ''' </summary>
  Public Class FooterProperties

    Public Property RunDateTime As Date? = Date.Now
    Public Property FooterText As String

  End Class

End Namespace
