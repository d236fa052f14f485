Imports RalnoRo.WinForms.Controls.TextBoxes
Imports Xunit

Public Class TextBoxTests
    ' The editor the user types into, inside the text box's Telerik box.
    Friend Shared Function Editor(box As Control) As TextBox
        Dim found = box.Controls.OfType(Of TextBox).FirstOrDefault
        If found IsNot Nothing Then Return found
        Return box.Controls.Cast(Of Control).Select(Function(c) Editor(c)).FirstOrDefault(Function(c) c IsNot Nothing)
    End Function

    <Fact>
    Public Sub NonMaskedTextBox_ValueIsCleanedAndBlankIsNothing()
        Using box As New NonMaskedTextBox
            ' The tab is dropped and the trailing space trimmed, so "ab<tab>c " reads back as
            ' "abc". All-blank text reads back as Nothing.
            Editor(box).Text = "ab" & vbTab & "c "
            Assert.Equal("abc", box.Value)
            Editor(box).Text = "   "
            Assert.Null(box.Value)
        End Using
    End Sub

    <Fact>
    Public Sub NonMaskedTextBox_ChangeTrackingCountsTypingNotValueSetInCode()
        Using box As New NonMaskedTextBox
            ' A value set in code becomes the baseline, so only text typed into the editor
            ' afterwards counts as changed. ResetPrevText makes the current text the new baseline.
            box.Value = "Saved"
            Assert.False(box.HasTextChanged)
            Editor(box).Text = "Typed"
            Assert.True(box.HasTextChanged)
            box.ResetPrevText()
            Assert.False(box.HasTextChanged)
        End Using
    End Sub

    <Fact>
    Public Sub NonMaskedTextBox_TextChangedOnlyWhileEventsNotSuppressed()
        Using box As New NonMaskedTextBox
            Dim count = 0
            AddHandler box.TextChanged, Sub(s, e) count += 1
            ' The first change is counted, but the one made while IsSuppressEvents is True is not,
            ' giving 1. The Finally restores the shared flag.
            Editor(box).Text = "a"
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try
                Editor(box).Text = "b"
            Finally
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try
            Assert.Equal(1, count)
        End Using
    End Sub

    <Fact>
    Public Sub NonMaskedTextBox_FilterRaisesEnterKeyPressedOncePerEnter()
        Using box As New NonMaskedTextBox With {.IsFilter = True}
            Dim count = 0
            AddHandler box.EnterKeyPressed, Sub(s, e) count += 1
            ' OnKeyDown is protected, so it is invoked by reflection on the inner editor, where a
            ' real key press would arrive.
            Dim onKeyDown = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            onKeyDown.Invoke(Editor(box), {New KeyEventArgs(Keys.Enter)})
            Assert.Equal(1, count)
        End Using
    End Sub

    <Fact>
    Public Sub MaskedNumericTextBox_ParsesFormattedAndPercentText()
        Using amount As New MaskedNumericTextBox(Of Decimal) With {.FormatString = "n2"}, share As New MaskedNumericTextBox(Of Decimal) With {.FormatString = "p1"}
            amount.Value = 1234.5D
            ' The n2 format gives two decimals and a group separator; the expected text assumes
            ' the current culture uses a comma for grouping and a point for decimals.
            Assert.Equal("1,234.50", Editor(amount).Text)
            Assert.Equal(1234.5D, CDec(amount.Value))
            ' With p1, "12.5 %" parses back to the fraction 0.125, that is, the percent divided by
            ' 100. Text that does not parse yields Nothing.
            Editor(share).Text = "12.5 %"
            Assert.Equal(0.125D, CDec(share.Value))
            Editor(amount).Text = "abc"
            Assert.Null(amount.Value)
        End Using
    End Sub
End Class
