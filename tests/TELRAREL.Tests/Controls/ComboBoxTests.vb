Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports Xunit

Public Class ComboBoxTests
    ''' <summary>
    ''' Two rows, 5 for USD and 7 for GBP, with CURRENCYID as the value and CURRENCYCODE as the
    ''' display text; each test starts with nothing selected.
    ''' </summary>
    Private Shared Function NewComboBox() As ComboBox
        Dim table As New DataTable
        table.Columns.Add("CURRENCYID", GetType(Integer))
        table.Columns.Add("CURRENCYCODE", GetType(String))
        table.Rows.Add(5, "USD")
        table.Rows.Add(7, "GBP")
        Dim combo As New ComboBox
        combo.Initialize(table, "CURRENCYID", "CURRENCYCODE")
        Return combo
    End Function

    <Fact>
    Public Sub SelectedValue_SelectsTheBoundRow()
        Using combo = NewComboBox()
            Assert.Null(combo.SelectedValue)
            combo.SelectedValue = 7
            Assert.Equal(7, combo.SelectedValue)
            Assert.Equal("GBP", combo.SelectedDataRow("CURRENCYCODE"))
            ' 99 is not in the table, so the selection is cleared instead of staying on 7.
            combo.SelectedValue = 99
            Assert.False(combo.SelectedValue.HasValue)
            Assert.Null(combo.SelectedDataRow)
        End Using
    End Sub

    <Fact>
    Public Sub SelectedValueChanged_OnlyOnChangeAndNotWhileSuppressed()
        Using combo = NewComboBox()
            Dim count = 0
            AddHandler combo.SelectedValueChanged, Sub(s, e) count += 1
            combo.SelectedValue = 5
            ' Setting the same value again raises no event, so the count stays at 1.
            combo.SelectedValue = 5
            Assert.Equal(1, count)
            ' IsSuppressEvents is a shared setting; the Finally clears it even if the assignment
            ' throws, so later tests still get events.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try
                combo.SelectedValue = 7
            Finally
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try
            Assert.Equal(1, count)
            Assert.Equal(7, combo.SelectedValue)
        End Using
    End Sub

    <Fact>
    Public Sub Initialize_KeepsASelectionStillInTheList()
        Using combo = NewComboBox()
            combo.SelectedValue = 7
            ' The copy is changed instead of the bound table. The first RemoveAt drops 5 and keeps
            ' 7 selected; the second drops 7, leaving no rows and no selection.
            Dim table = combo.Data.Copy
            table.Rows.RemoveAt(0)
            combo.Initialize(table, "CURRENCYID", "CURRENCYCODE")
            Assert.Equal(7, combo.SelectedValue)
            table.Rows.RemoveAt(0)
            combo.Initialize(table, "CURRENCYID", "CURRENCYCODE")
            Assert.Null(combo.SelectedValue)
        End Using
    End Sub
End Class
