' Builds the engagement letter editor screen as nested sections, columns, rows and cells for the
' WinForms layout library. CreateScreen stacks a fixed-height header holding the title and
' subtitle labels above a content section. That content section's only cell holds the panel from
' GetMainPanel. GetMainPanel lays out client name, calendar year and currency as label-and-input
' rows, then a separator and a row with the cancel and save buttons. All labels, inputs and
' buttons come from the configuration's Fields, so they must exist before CreateScreen runs; only
' the separator is created here.
Namespace EngagementLetter.Editor

    Public Class View

        ''' <summary>
        ''' Supplies through Fields every control placed on the screen; it is read when CreateScreen
        ''' runs, not when the view is constructed.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns the whole screen: section 0 is the 88-high header and section 1 the content
        ''' area. Each call builds new layout objects but places the same control instances from
        ''' _cfg.Fields.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 88
                }
            }

            ' The header column takes its colours from MAINFORMSV and pads its contents by 10 on
            ' every side, so the two 32-high rows sit inside that margin.
            views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                 .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                 .BackColor = MAINFORMSV.ApplicationColor,
                 .ForeColor = MAINFORMSV.ForeColor,
                 .Padding = New Padding(10, 10, 10, 10)})

            ' Rows are later reached by position, so ViewRows(0) and ViewRows(1) depend on rows
            ' being added in this order; adding a row earlier would shift every index used after
            ' it.
            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 32})
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                 .Control = _cfg.Fields.HeaderPanelTitleLabel,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100})

            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 32})
            views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                 .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100})

            ' The content section gets no height settings, so its size is left to the layout
            ' library rather than fixed like the header.
            views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
            views(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                 .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                     New RalnoRo.WinForms.Layout.Views.ViewCell With {
                         .Control = GetMainPanel(),
                         .Padding = New Padding(5, 0, 5, 0)
                     }
                 }
            })

            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(views) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            ' The 107 height fits the three input rows exactly: 3 × 29 = 87, plus the column's top
            ' and bottom padding of 10 each, gives 107. Changing a row height or that padding
            ' means updating this value.
            Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 107
                }
            }

            ' The 300-wide column loses 10 on each side to padding, leaving 280 across each row,
            ' of which the label cell takes a fixed 100 and the input cell is sized by percent.
            views(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 300,
                        .Padding = New Padding(10, 10, 10, 10)})

            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                       .Height = 29})
            ' Each cell gets 6 of bottom padding inside its 29-high row, keeping a gap between
            ' consecutive label-and-input pairs.
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                 .Control = _cfg.Fields.ClientNameTextBox_Label,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                 .Control = _cfg.Fields.ClientNameTextBox,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                           .Height = 29})
            views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                 .Control = _cfg.Fields.CalendarYearTextBox_Label,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                 .Control = _cfg.Fields.CalendarYearTextBox,
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                 .Padding = New Padding(0, 0, 0, 6)})

            views(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                       .Height = 29})
            views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.CurrencyIDComboBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)})
            views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.CurrencyIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)})

            ' The 55 height also matches its contents: the 5-high separator row plus the 40-high
            ' button row make 45, and the column's bottom padding of 10 brings it to 55, since its
            ' top padding is 0.
            views.Add(
                 New RalnoRo.WinForms.Layout.Views.ViewSection With {
                     .HeightSizeType = SizeType.Absolute,
                     .Height = 55})

            views(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 5
            })
            views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})

            views(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                     .HeightSizeType = SizeType.Absolute,
                        .Height = 40})
            ' This cell has no control or size settings and takes the first position in the row,
            ' ahead of the two fixed 100-wide buttons.
            views(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)

            ' Cancel is placed before Save; its 10 of right padding separates the two buttons, and
            ' both get 10 of top padding within the 40-high row.
            views(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                 .Control = _cfg.Fields.MainCancelButton,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 100,
                 .Padding = New Padding(0, 10, 10, 0)})
            views(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                 .Control = _cfg.Fields.MainSaveButton,
                 .WidthSizeType = SizeType.Absolute,
                 .Width = 100,
                 .Padding = New Padding(0, 10, 0, 0)})

            Return New RalnoRo.WinForms.Layout.Panels.Panel(views)


        End Function

    End Class

End Namespace
