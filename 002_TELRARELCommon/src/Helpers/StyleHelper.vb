Namespace Helpers
    ''' <summary>
    ''' Holds StyleHelper for code that writes Helpers.StyleHelper with the Common helpers in mind.
    ''' It is nested in a module so that a bare StyleHelper in files that import both this namespace
    ''' and RalnoRo.WinForms.Helpers still means the framework's StyleHelper.
    ''' </summary>
    Public Module StyleHelpers
        Public NotInheritable Class StyleHelper
            ''' <summary>
            ''' The screens' font (Tahoma), as RalnoRo's StyleHelper.GetFont gives it.
            ''' </summary>
            Public Shared Function GetFont(Optional fontSize As Single = 8.25F, Optional isBold As Boolean = False, Optional isItalic As Boolean = False) As Font
                Dim style As FontStyle = FontStyle.Regular
                If isBold Then style = style Or FontStyle.Bold
                If isItalic Then style = style Or FontStyle.Italic
                Return New Font("Tahoma", fontSize, style)
            End Function
        End Class
    End Module
End Namespace
