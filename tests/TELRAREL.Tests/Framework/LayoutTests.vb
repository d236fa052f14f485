Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Tabs
Imports Xunit

Namespace Framework
    Public Class LayoutTests
        <Fact>
        Public Sub FindPanelByIdFindsNestedPanels()
            ' The section has two columns. The row is added under the second column, CONTENT, so
            ' the search has to go one level deeper to find it.
            Dim section As New ViewSection
            section.AddViewColumn(New ViewColumn With {.Id = "FILTER"})
            section.AddViewColumn(New ViewColumn With {.Id = "CONTENT"})
            section.ViewColumns(1).AddViewRow(New ViewRow With {.Id = "ROW", .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = New TextBox With {.Name = "Box"}}}})
            Dim panel As New LayoutPanel(New List(Of ViewSection) From {section})

            Dim row = panel.FindPanelById("ROW")
            Assert.NotNull(row)
            Assert.Equal("Box", row.Controls(0).Name)
            ' The found row's Parent is the same object as the CONTENT panel. The search therefore
            ' returns the live controls, not copies.
            Assert.Same(panel.FindPanelById("CONTENT"), row.Parent)
            Assert.Null(panel.FindPanelById("MISSING"))
            ' Both an unknown id and an empty id give Nothing rather than throwing.
            Assert.Null(panel.FindPanelById(""))
        End Sub

        <Fact>
        Public Sub SelectDefaultTabRaisesTabChangedOnlyOnAChange()
            ' Screens call SelectDefaultTab from the Refresh that TabChanged runs.
            Dim strip As New TabStrip(New List(Of Tab) From {New Tab With {.Name = "A"}, New Tab With {.Name = "B"}}, "A")
            ' The strip is hosted on a shown form before any tab is selected.
            Using form As New Form
                form.Controls.Add(strip.TabDock)
                form.Show()
                Dim raised As Integer
                AddHandler strip.TabChanged, Sub(s, e) raised += 1
                ' A is already the default tab, so selecting it raises nothing.
                strip.SelectDefaultTab()
                Assert.Equal(0, raised)
                strip.SelectTab("B")
                strip.SelectDefaultTab()
                Assert.Equal("A", strip.SelectedTab)
                ' The two events are one for moving to B and one for moving back to A.
                Assert.Equal(2, raised)
            End Using
        End Sub
    End Class
End Namespace
