' Builds the selector screen as a tree of layout sections, columns, rows and cells, and wraps that
' tree in a layout panel. CreateScreen lays out a fixed-height header holding the title and
' subtitle labels above a content section. The content section's single cell holds the panel
' returned by GetMainPanel. GetMainPanel stacks the search label and text box over the grid, then
' a separator, then a row with the clear and cancel buttons. Every control except the separator is
' read from the configuration passed to the constructor.
Namespace Client.Selector

    Public Class View

        ''' <summary>
        ''' Configuration given at construction. Its Fields supply the controls placed by both
        ''' layout builders, and it is the only state they share.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Each call builds a new section list and calls GetMainPanel once, so each call yields a
        ''' new panel tree around the controls held in Fields. The returned panel carries the
        ''' screen-panel Id constant.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' Sections, columns and rows are later reached by position (Item(0), ViewColumns(0),
            ' ViewRows(1)), so the order of the Add calls decides what each With block configures.
            ' Inserting an entry earlier would shift those indices.
            Dim screenSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            With screenSections
                ' The 88 height fits the contents: two 32-high rows give 64, and the column's 10
                ' top and 10 bottom padding bring it to 84.
                .Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 88
                })
                With .Item(0)
                    .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                        .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Padding(10, 10, 10, 10)
                    })
                    With .ViewColumns(0)
                        .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 32
                        })
                        ' Cells go into the row just added. ViewRows(0) and ViewRows(1) only match
                        ' the title and subtitle rows because the AddViewRow calls run in this
                        ' order.
                        .ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.HeaderPanelTitleLabel,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100
                        })
                        .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 32
                        })
                        .ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100
                        })
                    End With
                End With
                ' The content section sets no height, so its sizing is left to the section's
                ' defaults rather than an absolute value.
                .Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
                With .Item(1)
                    .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                        .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                    })
                    With .ViewColumns(0)
                        .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                            .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                    .Control = GetMainPanel(),
                                    .Padding = New Padding(5, 0, 5, 0)
                                }
                            }
                        })
                    End With
                End With
            End With
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(screenSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Builds the search panel as two stacked sections: the search area with the grid, and the
        ''' button bar.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim mainPanelSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            With mainPanelSections
                ' 299 matches the contents exactly: rows of 29 and 250 make 279, plus 10 top and
                ' 10 bottom padding on the column.
                .Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 299
                })
                With .Item(0)
                    ' This is the section's only column, so its 900 width bounds both the search
                    ' row and the grid.
                    .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 900,
                        .Padding = New Padding(10, 10, 10, 10)
                    })
                    With .ViewColumns(0)
                        .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 29
                        })
                        ' The label and text box share the first row, and each has 6 bottom
                        ' padding, as does the grid below.
                        .ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.SearchTextBox_Label,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 50,
                            .Padding = New Padding(0, 0, 0, 6)
                        })
                        .ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.SearchTextBox,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(0, 0, 0, 6)
                        })

                        .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 250
                        })
                        .ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.Grid,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(0, 0, 0, 6)
                        })
                    End With
                End With

                ' 55 matches the contents: rows of 5 and 40 make 45, plus the column's 10 bottom
                ' padding, since its top padding is 0.
                .Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 55
                    })
                With .Item(1)
                    .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                        .Padding = New Padding(5, 0, 5, 10)
                    })
                    With .ViewColumns(0)
                        .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 5
                        })
                        ' The separator is the one control created here rather than taken from the
                        ' configuration.
                        .ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = New RalnoRo.WinForms.Controls.Separators.Separator
                        })
                        .AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 40
                        })
                        ' An empty cell with no control or size goes first, so the clear and
                        ' cancel buttons are the second and third cells of the row.
                        .ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
                        .ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.MainClearButton,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 100,
                            .Padding = New Padding(0, 10, 10, 0)
                        })
                        .ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.MainCancelButton,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 100,
                            .Padding = New Padding(0, 10, 0, 0)
                        })
                    End With
                End With

            End With
            ' Returned as a plain Panel with no Id, unlike the screen panel.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(mainPanelSections)

        End Function


    End Class

End Namespace
