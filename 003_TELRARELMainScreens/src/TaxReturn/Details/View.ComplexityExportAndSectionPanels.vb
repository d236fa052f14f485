' Builds three layout panels for the tax return details view. The first is a complexity panel with
' a refresh button, a grid and a cancel/save row. The second holds the CCH response text box, and
' the third is a win screen panel with a question ID filter above its grid. Each function nests
' sections, columns, rows and cells in a ViewSection list, puts controls from _cfg.Fields into
' cells, then wraps the list in a Panels.Panel with auto scrolling. Sections, columns and cells
' are reached by index in the order they were added, so each must be added before its index is
' used, and reordering the Add calls moves controls between slots.
Imports Newtonsoft.Json
Imports RalnoRo.WinForms.Core
Imports RalnoRo.WinForms.UI
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Views
Imports Telerik.WinControls.Data
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Helpers.Export

Namespace TaxReturn.Details
    Partial Public Class View

        ' Sub panel getters
        Private Function GetTaxReturnComplexityPanel() As Panels.Panel
            ' Lays out three stacked sections: a fixed 39 px header, a grid section sized Percent
            ' 100 that takes the height left over, and a fixed 35 px footer. Under the Windows
            ' Forms SizeType rules, Absolute means pixels and Percent means a share of the space
            ' left after the absolute parts.
            Dim vp As New List(Of ViewSection)

            vp.Add(New ViewSection With {
                   .HeightSizeType = Windows.Forms.SizeType.Absolute,
                   .Height = 39
               })

            vp.Add(New ViewSection With {
                   .HeightSizeType = Windows.Forms.SizeType.Percent,
                   .Height = 100
               })

            ' The header splits into a fixed 200 px column for the refresh button and a Percent
            ' 100 column that takes the rest of the width. The 160 px button plus the column's two
            ' 10 px side paddings comes to 180 px, which fits inside 200.
            vp(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 200,
                .Padding = New Padding(10, 10, 10, 10)
            })

            vp(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })

            vp(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.TaxReturnComplexity_TaxReturnComplexity_RefreshButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 0, 6)
            })

            vp(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })

            vp(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })

            ' This cell has no control, so the second header column holds only empty space beside
            ' the button.
            vp(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })

            vp(1).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })

            vp(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })

            vp(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.TaxReturnComplexityGrid,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })


            ' The footer is added only after the first two sections are filled in, yet it still
            ' lands at index 2 because List.Add appends. Using vp(2) before this line would throw
            ' ArgumentOutOfRangeException.
            vp.Add(New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 35
            })

            ' A column created without properties takes its width and padding from the ViewColumn
            ' defaults.
            vp(2).AddViewColumn(New ViewColumn())

            vp(2).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 30
            })

            ' An empty, default-sized cell comes first in the footer row. The Cancel and Save
            ' buttons follow it in the order added, each 100 px wide with 10 px right padding.
            vp(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())

            vp(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.TaxReturnComplexityCancelButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)
            })

            vp(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.TaxReturnComplexitySaveButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)
            })

            Dim p As New Panels.Panel(vp)

            ' With AutoScroll on, the panel shows scroll bars once its client area is smaller than
            ' 1704 by 269 px, instead of compressing the layout further.
            p.AutoScrollMinSize = New Drawing.Size(1704, 269)
            p.AutoScroll = True

            Return p
        End Function

        Private Function GetCCHExportErrorPanel() As Panels.Panel
            ' Builds one full-height section with a single 600 px column whose only row holds the
            ' CCH response text box. The Percent 100 row and cell let the box fill that column
            ' inside its 10 px padding.
            Dim vp As New List(Of ViewSection)

            vp.Add(New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })

            vp(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 600,
                .Padding = New Padding(10, 10, 10, 10)
            })

            vp(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })

            vp(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.CCHResponseTextTextBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            Dim p As New Panels.Panel(vp)

            ' The 759 px minimum height is larger than in the other two panels, so the text box
            ' keeps more vertical room before scrolling starts.
            p.AutoScrollMinSize = New Drawing.Size(1704, 759)
            p.AutoScroll = True

            Return p
        End Function

        Private Function GetTaxReturn_WinScreenPanel() As Panels.Panel
            ' Follows the complexity panel's pattern: a fixed 39 px header over a Percent 100 grid
            ' section. There is no footer here, and the fixed-width column comes second, so the
            ' filter controls sit at the right end of the header.
            Dim vp As New List(Of ViewSection)

            vp.Add(New ViewSection With {
                   .HeightSizeType = Windows.Forms.SizeType.Absolute,
                   .Height = 39
               })

            vp.Add(New ViewSection With {
                   .HeightSizeType = Windows.Forms.SizeType.Percent,
                   .Height = 100
               })

            vp(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })

            vp(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })

            ' This empty cell and its Percent 100 column take up the header width to the left of
            ' the filter.
            vp(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })


            vp(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 500,
                .Padding = New Padding(10, 10, 10, 10)
            })

            vp(0).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })

            ' The label gets a fixed 150 px and the combo box a Percent 100 width in the same row.
            ' For example, if the percent cell fills what the 500 px column leaves after its two
            ' 10 px side paddings and the label, the combo box is about 330 px wide.
            vp(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.TaxReturn_WinScreen_QuestionIDFilterComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            })

            vp(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.TaxReturn_WinScreen_QuestionIDFilterComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            vp(1).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })

            vp(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            })

            ' The grid fills the Percent 100 row of the lower section, so it grows with the
            ' panel's height below the fixed header.
            vp(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.TaxReturn_WinScreenGrid,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            Dim p As New Panels.Panel(vp)

            ' The panel scrolls rather than shrinking below 1704 by 229 px, a smaller minimum
            ' height than the complexity panel because there is no footer.
            p.AutoScrollMinSize = New Drawing.Size(1704, 229)
            p.AutoScroll = True

            Return p
        End Function
    End Class
End Namespace
