' Builds the layout tree for a client price editor screen out of sections, columns, rows and
' cells, and places in it the controls read from the configuration's Fields. CreateScreen makes
' the outer layout: an 88 px header section that holds the title and subtitle labels, and a
' content section whose only cell holds the panel built by GetMainPanel. GetMainPanel stacks two
' sections. The first is a fixed-height form of label and input rows. The second holds a separator
' and the Delete, Cancel and Save buttons. The only state is the configuration passed to the
' constructor, which both methods read while they build.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators

Namespace ClientPrice.Editor
    ''' <summary>
    ''' Arranges controls and creates none of the input controls. Every label, box and button comes
    ''' from _cfg.Fields; the only control made here is the Separator in the button section. Each
    ''' call to CreateScreen builds a new tree of sections, columns, rows and cells.
    ''' </summary>
    Public Class View
#Region "Private Items"

        ''' <summary>
        ''' Holds the configuration given to the constructor. Both CreateScreen and GetMainPanel
        ''' read it only through its Fields member, to get the controls they place.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Stores the configuration with no check. If config is Nothing, nothing fails here; the
        ''' error only appears when CreateScreen first reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Builds the full screen as a LayoutPanel tagged SCREEN_PANEL. Section 0 is the header and
        ''' section 1 is the content area. GetMainPanel is called while section 1's row is built, so
        ''' its form and buttons are nested inside the one content cell. The header column gets the
        ''' application colors from MAINFORMSV, and its labels take the full width through Percent
        ''' 100 cells.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header section is created inside the collection initializer so sections(0) can
            ' address it at once. Its two 32 px rows plus 10 px of top and bottom column padding
            ' come to 84 of its 88 px. Taller rows or more padding would go past the fixed height.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 88
                }
            }

            'Main Sections are for headers
            With sections(0)
                'Add ViewColumn to Section
                .AddViewColumn(New ViewColumn() With {
                    .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                    .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Padding(10, 10, 10, 10)
                })

                'Add ViewRow to ViewColumn
                .ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 32
                })

                'Add ViewCell to ViewRow
                .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                        .Control = _cfg.Fields.HeaderPanelTitleLabel,
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100
                    })

                'Add ViewRow to ViewColumn
                .ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 32
                })

                'Add ViewCell to ViewRow
                .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                        .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100
                    })
            End With

            'container panel
            With sections
                ' The content section gets no height size type or height, unlike the 88 px header.
                ' Its size therefore comes from the layout library's default for a section.
                .Add(New ViewSection())
                ' The content column is tagged CONTENT_PANEL and has only one row. That row's one
                ' cell holds the panel from GetMainPanel, with 5 px of padding on the left and
                ' right and no padding on the top or bottom.
                .Item(1).AddViewColumn(New ViewColumn() With {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                })

                'Add ViewRow to ViewColumn
                .Item(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell() With {
                            .Control = GetMainPanel(),
                            .Padding = New Padding(5, 0, 5, 0)
                            }
                        }
                    })
            End With

            ' The sections list is passed to the LayoutPanel as it stands, in order: index 0 is
            ' the header and index 1 is the content. Changing the order in the list changes the
            ' order of the parts on screen.
            Return New LayoutPanel(sections) With {
                .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
            }
        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Returns a Panel of two stacked sections. The first is a 500 px wide, fixed-height form
        ''' with 11 rows. The second is a button bar below it. Unlike CreateScreen, it returns a
        ''' Panel, not a LayoutPanel, and it sets no Id on the result.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            ' Rows are added and then reached by position, as ViewRows(n) and Item(n). Each cell
            ' block's index must match the row added just before it. Inserting a row in the middle
            ' means renumbering every index that follows it.
            Dim sections As New List(Of ViewSection)

            ' Each form row starts with a 165 px Absolute label cell, then a Percent 100 input
            ' cell. Rows 4, 7, 8 and 10 add a second pair: a 100 px Absolute label with 15 px of
            ' left padding, then another Percent 100 input. Take row 7 as an example. Inside the
            ' 480 px left after the column's 10 px side padding, the Absolute cells use 165 + 100
            ' = 265 px. The two Percent cells are both set to 100, so they split the rest the same
            ' way.
            With sections
                ' The height of 339 is exactly what the form needs. Eleven rows of 29 px make 319
                ' px, and the column's 10 px top and bottom padding adds 20 more, for 339. Adding
                ' a row without raising this height leaves no room for it. Every cell also has 6
                ' px of bottom padding, so 23 px of each 29 px row is left for its control.
                .Add(New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 339
                   }
                )

                'Add ViewColumn to Section
                .Item(0).AddViewColumn(New ViewColumn() With {
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 500,
                    .Padding = New Padding(10, 10, 10, 10)
                })

                'Add ViewRow to ViewColumn
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ClientIDSelector_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 165
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ClientIDSelector,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ClientIDSelector_Button,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(6, 0, 0, 6),
                    .Width = 37
                    })

                'Add ViewRow to ViewColumn
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.EngagementLetterIDComboBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 165
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.EngagementLetterIDComboBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewRow to ViewColumn
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ProjectTypeIDComboBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 165
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ProjectTypeIDComboBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewRow to ViewColumn
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ProjectComplexityIDComboBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 165
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ProjectComplexityIDComboBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewRow to ViewColumn
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.TaxYearFromComboBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 165
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.TaxYearFromComboBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.TaxYearToComboBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(15, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.TaxYearToComboBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewRow to ViewColumn
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.FormQtyTextBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 165
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.FormQtyTextBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewRow to ViewColumn
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.CurrencyCodeTextBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 165
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.CurrencyCodeTextBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewRow to ViewColumn
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ClientPriceTextBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 165
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ClientPriceTextBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ClientFullPriceTextTextBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(15, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ClientFullPriceTextTextBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewRow to ViewColumn
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.StandardPriceTextBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 165
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.StandardPriceTextBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.StandardFullPriceTextTextBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(15, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.StandardFullPriceTextTextBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewRow to ViewColumn
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ClientPricePercentTextBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 165
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.ClientPricePercentTextBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewRow to ViewColumn
                .Item(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.PrevYearClientPriceTextTextBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 165
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.PrevYearClientPriceTextTextBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.PrevYearClientFullPriceTextTextBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(15, 0, 0, 6),
                    .Width = 100
                    })

                'Add ViewCell to ViewRow
                .Item(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.PrevYearClientFullPriceTextTextBox,
                    .WidthSizeType = SizeType.Percent,
                    .Padding = New Padding(0, 0, 0, 6),
                    .Width = 100
                    })


                'next panel displayed under the section above
                .Add(New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 55
                 })

                'Add ViewColumn to Section
                .Item(1).AddViewColumn(New ViewColumn() With {
                    .Padding = New Padding(5, 0, 5, 10)
                })

                'Add ViewRow to ViewColumn
                .Item(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 5
                    })

                'Add ViewCell to ViewRow
                .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                    .Control = New Separator()
                })

                'Add ViewRow to ViewColumn
                .Item(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 40
                    })

                'Add ViewCell to ViewRow
                .Item(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())

                'Add ViewCell to ViewRow
                .Item(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.MainDeleteButton,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 10, 10, 0),
                    .Width = 100
                    })

                'Add ViewCell to ViewRow
                .Item(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.MainCancelButton,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 10, 10, 0),
                    .Width = 100
                    })

                'Add ViewCell to ViewRow
                .Item(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                    .Control = _cfg.Fields.MainSaveButton,
                    .WidthSizeType = SizeType.Absolute,
                    .Padding = New Padding(0, 10, 0, 0),
                    .Width = 100
                    })

            End With

            ' The second section is 55 px high. Its 5 px separator row and 40 px button row make
            ' 45 px, and the column's 10 px bottom padding adds 10, for 55. In the button row, the
            ' first cell has no control and no width setting, so the layout's default sizing
            ' decides the space before the three 100 px buttons. Delete and Cancel each have 10 px
            ' of right padding to space them. Save, the last button, has none. All three have 10
            ' px of top padding inside the 40 px row.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
        End Function

#End Region

    End Class
End Namespace
