Namespace Helpers
Public Class StyleHelper
    Private Shared ReadOnly rand As New Random()
    Public Shared Function GetFont(fontSize As Single, Optional isBold As Boolean = False, Optional isItalic As Boolean = False) As Font
        Dim style As FontStyle = FontStyle.Regular
        If isBold Then
            ' Bold and Italic combine through Or, so both can be set.
            style = FontStyle.Bold
        End If
        If isItalic Then
            style = style Or FontStyle.Italic
        End If
        ' Always Tahoma; each call creates a new Font that the caller owns and disposes.
        Return New Font(New FontFamily("Tahoma"), fontSize, style)
    End Function
    Public Shared Function RandomColour() As Color
        ' Next(256) gives 0 to 255 per channel; alpha stays 255, so the colour is fully opaque.
        Return Color.FromArgb(rand.Next(256), rand.Next(256), rand.Next(256))
    End Function
End Class
End Namespace
