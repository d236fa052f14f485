Imports RalnoRo.WinForms.Controls.TextBoxes
Imports Xunit

Public Class NumBoxTests
    <Fact>
    Public Sub MaskedNumericTextBox_KeepsANumberItsFormatWouldShowInExponentForm()
        ' The PFIC Sale editor's Units Sold box.
        Using units As New MaskedNumericTextBox(Of Decimal) With {.FormatString = "g3", .MaxLength = 28}
            ' 1002500 has seven significant digits, more than g3's three, so g3 would print it as
            ' 1E+06. The box must keep the value and show plain digits instead.
            units.Value = 1002500D
            Assert.Equal(1002500D, CDec(units.Value))
            Assert.Equal("1002500", TextBoxTests.Editor(units).Text)
        End Using
    End Sub
End Class
