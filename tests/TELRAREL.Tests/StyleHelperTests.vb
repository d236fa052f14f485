Imports RalnoRo.WinForms.Helpers
Imports Xunit

Public Class StyleHelperTests
    <Fact>
    Public Sub GetFont_CombinesBoldAndItalic()
        ' Using disposes the font, and both style flags must be set on the same font at size 9.
        Using f = StyleHelper.GetFont(9, isBold:=True, isItalic:=True)
            Assert.True(f.Bold)
            Assert.True(f.Italic)
            Assert.Equal(9.0F, f.Size)
        End Using
    End Sub
End Class
