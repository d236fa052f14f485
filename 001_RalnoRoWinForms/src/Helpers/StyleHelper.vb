' Builds Tahoma fonts in the sizes the screens use and makes random opaque colours from one shared
' Random.
Namespace Helpers
Public Class StyleHelper
    Private Shared ReadOnly rand As New Random()
    ''' <summary>The font sizes the screens use.</summary>
    Public NotInheritable Class FontSizes
        Public Const Size14 As Single = 14
        Public Const Size12 As Single = 12
        Public Const Size8Point25 As Single = 8.25
        Public Const Size8 As Single = 8
    End Class
    Public Shared Function GetFont(Optional fontSize As Single = FontSizes.Size8Point25, Optional isBold As Boolean = False, Optional isItalic As Boolean = False) As Font
        Dim style As FontStyle = FontStyle.Regular
        If isBold Then
            ' Bold replaces Regular; italic is then ORed in, so both flags give Bold Or Italic.
            style = FontStyle.Bold
        End If
        If isItalic Then
            style = style Or FontStyle.Italic
        End If
        Return New Font("Tahoma", fontSize, style)
    End Function
    ' The same, under the argument names some callers use.
    Public Shared Function GetFont(fontSize As Double, bold As Boolean, italic As Boolean) As Font
        ' Narrows the size to Single and reuses the main overload, so both give the same Tahoma
        ' font.
        Return GetFont(CSng(fontSize), bold, italic)
    End Function
    Public Shared Function RandomColour() As Color
        ' Next(256) returns 0 to 255 for each channel; FromArgb with three arguments leaves alpha
        ' at 255.
        Return Color.FromArgb(rand.Next(256), rand.Next(256), rand.Next(256))
    End Function
End Class
End Namespace
