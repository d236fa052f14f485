' Builds the editor's layout tree from the controls in the configuration's Fields. CreateScreen
' makes a fixed-height header section with the title and subtitle, then a content section whose
' single cell holds the panel from GetMainPanel. That panel stacks the two question rows above a
' separator and the button row. Sections, columns and rows are always reached by index right after
' being added, so each index depends on the order of the Add calls above it. The Fields controls
' must already exist, since they are placed by reference.
Namespace TaxReturn_FATCAAsset.Editor
Public Class View
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        ' The 88-pixel header height holds two 32-pixel rows plus 10 pixels of top and bottom
        ' padding: 32 + 32 + 10 + 10 = 84, leaving 4 spare.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88})

        sections(0).AddViewColumn(
            New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                          .BackColor = MAINFORMSV.ApplicationColor,
                          .ForeColor = MAINFORMSV.ForeColor,
                          .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                         })

        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})


        ' ViewRows(1) is the row just added, so adding another row before it would shift this
        ' index.
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

        ' The content section sets no height, unlike the 88-pixel header.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetMainPanel(), .Padding = New Windows.Forms.Padding(5, 0, 5, 0)}
            }
        })

        ' The outer panel is tagged with the screen-panel ID, while its two columns carry the
        ' header and content IDs.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        ' 78 matches the question rows exactly: two 29-pixel rows plus 10 + 10 pixels of column
        ' padding.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 78})

        With sections.Item(0)
            .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                           .WidthSizeType = Windows.Forms.SizeType.Absolute,
                           .Width = 590,
                           .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                           })
            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Labels get a fixed 360 pixels; of the 570 pixels inside the 590-wide column's
            ' padding, 210 remain for the percent-sized input beside each label.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FATCAAssetYNAnswerIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 360, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FATCAAssetYNAnswerIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FBARAssetCountryTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 360, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FBARAssetCountryTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        End With

        ' 55 covers the 5-pixel separator row, the 40-pixel button row and the column's 10-pixel
        ' bottom padding.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})

        With sections.Item(1)
            .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Padding = New Windows.Forms.Padding(5, 0, 5, 10)})
            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator()}) 'add a separator
            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
            ' This unsized empty cell comes first, so the two 100-pixel button cells follow it at
            ' the end of the row.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
            ' Close has 10 pixels of right padding that Save lacks, which keeps a gap between the
            ' two buttons; both get 10 pixels above.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 10, 10, 0)})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 10, 0, 0)})

        End With

        ' A plain Panel is returned here, and CreateScreen places it inside its content cell with
        ' 5 pixels of padding on each side.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
    End Function
End Class
End Namespace
