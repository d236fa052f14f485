' Builds the layout tree for an editor screen out of sections, columns, rows and cells, with each
' cell wrapping a control taken from the shared configuration's Fields. CreateScreen stacks a
' fixed-height header section, holding a title row and a subtitle row, above a content section.
' The content section's single cell holds the panel returned by GetMainPanel. That panel holds a
' labelled combo box, then a separator and a row with cancel and save buttons. The view only
' arranges controls, so every control it places must already exist on _cfg.Fields when
' CreateScreen runs.
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports TELRAREL.Main

Namespace TaxReturn_Health.Editor

    Public Class View

#Region "Private Properties"

        ''' <summary>
        ''' Source of every control placed in the layout; it is set once in the constructor and only
        ''' read afterwards.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Public Methods"

        Public Function CreateScreen() As LayoutPanel

            ' The 88 height covers the header's content: two 32-high rows plus 10 top and 10
            ' bottom column padding make 84.
            Dim layout As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 88
                }
            }

            layout(0).AddViewColumn(
                New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                       .BackColor = MAINFORMSV.ApplicationColor,
                                       .ForeColor = MAINFORMSV.ForeColor,
                                       .Padding = New Padding(10,
                                                              10,
                                                              10,
                                                              10)})

            ' Rows and cells are reached by index, so each AddViewRow must run before the
            ' ViewRows(n) call that fills it; ViewRows(0) exists only after this line.
            layout(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                    .Height = 32})

            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                                     .WidthSizeType = SizeType.Percent,
                                     .Width = 100})

            layout(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                    .Height = 32})

            layout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                     .WidthSizeType = SizeType.Percent,
                                     .Width = 100})

            ' Added with no size settings, so this section's height is left to the library's
            ' default rather than fixed like the header; it must be the second section added for
            ' layout(1) to refer to it.
            layout.Add(
                New ViewSection(
                    ))

            layout(1).AddViewColumn(
                    New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL}
                )

            ' This row is given its cell list directly, instead of adding cells after AddViewRow
            ' as the header does.
            layout(1).ViewColumns(0).AddViewRow(
                New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                    New ViewCell() With {.Control = GetMainPanel(),
                                         .Padding = New Padding(5, 0, 5, 0)}
                }}
                )

            ' The screen Id marks this panel as the outermost one, holding the header and content
            ' sections.
            Return New LayoutPanel(layout, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Builds the content area, placing the combo box row above the separator and the button
        ''' row.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim layout As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 49
                }
            }

            ' Of the column's 250 width, 20 goes to left and right padding and 140 to the label
            ' cell, and the 100-percent combo cell is given the rest.
            layout(0).AddViewColumn(
                New ViewColumn() With {
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 250,
                    .Padding = New Padding(10,
                                           10,
                                           10,
                                           10)
                }
            )

            layout(0).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                }
            )

            ' The label and the combo both get 6 bottom padding, so they stay aligned within the
            ' 29-high row.
            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell() With {
                    .Control = _cfg.Fields.HealthYNAnswerIDComboBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 140,
                    .Padding = New Padding(0, 0, 0, 6)
                }
            )

            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell() With {
                    .Control = _cfg.Fields.HealthYNAnswerIDComboBox,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                }
            )

            ' The 55 height matches its contents: a 5-high separator row plus a 40-high button row
            ' plus 10 bottom padding.
            layout.Add(
                New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 55
                }
            )
            layout(1).AddViewColumn(
                    New ViewColumn() With {
                        .Padding = New Padding(5,
                                               0,
                                               5,
                                               10)
                    }
                )

            layout(1).ViewColumns(0).AddViewRow(
                New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 5
                }
            )

            layout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell() With {
                    .Control = New RalnoRo.WinForms.Controls.Separators.Separator()
                }
            )

            layout(1).ViewColumns(0).AddViewRow(
                    New ViewRow() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 40
                    }
                )

            ' An empty cell with no width set, placed ahead of the two fixed 100-wide buttons so
            ' they follow it in the row.
            layout(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell(
                )
            )

            ' The 10 right padding on cancel leaves a gap before the save button, which has no
            ' right padding.
            layout(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
                    New ViewCell() With {
                       .Control = _cfg.Fields.MainCancelButton,
                       .WidthSizeType = SizeType.Absolute,
                       .Width = 100,
                       .Padding = New Padding(0,
                                              10,
                                              10,
                                              0)
                    }
                )

            layout(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell() With {
                    .Control = _cfg.Fields.MainSaveButton,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 100,
                    .Padding = New Padding(0,
                                               10,
                                               0,
                                               0)
                }
            )


            Return New RalnoRo.WinForms.Layout.Panels.Panel(layout, Nothing, Nothing)

        End Function

#End Region

    End Class

End Namespace
