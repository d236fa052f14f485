' Builds the editor screen's layout as nested sections, columns, rows and cells, and places
' controls taken from the configuration's Fields. CreateScreen stacks a fixed-height header
' holding the title and subtitle with a content section. That content section holds the panel
' produced by GetMainPanel. GetMainPanel lays out seven label/input rows in a 400-pixel column,
' followed by a button bar with a separator and the Delete, Cancel and Save buttons. Controls are
' read from the configuration while the layout is built, so Fields must be populated before
' CreateScreen runs.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Controls.Separators

Namespace TaxPayment_NonUS.Editor
    Public Class View
        ''' <summary>
        ''' Source of every control placed on the screen; it is only read here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' ViewClass for the Editor ScreenClass.
        ''' </summary>
        ''' <param name="config">The Configuration object.</param>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Creates the LayoutPanel for the ScreenClass.
        ''' </summary>
        ''' <returns>The LayoutPanel for the ScreenClass.</returns>
        Public Function CreateScreen() As LayoutPanel

            ' Sections stack top to bottom in list order, so index 0 is the header and index 1 is
            ' the content.
            Dim sections As New List(Of ViewSection)

            ' The two 32-pixel rows and the column's 10-pixel top and bottom padding come to 84 of
            ' these 88 pixels.
            sections.Add(New ViewSection With {
                     .HeightSizeType = SizeType.Absolute,
                     .Height = 88
                   })

            ' The header column takes its colours from MAINFORMSV rather than fixed values.
            sections(0).AddViewColumn(New ViewColumn() With {
                             .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                             .BackColor = MAINFORMSV.ApplicationColor,
                             .ForeColor = MAINFORMSV.ForeColor,
                              .Padding = New Padding(10, 10, 10, 10)
                          })

            ' Rows and cells are reached by index right after they are added, so ViewRows(0) here
            ' is the row just created.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                             .HeightSizeType = SizeType.Absolute,
                             .Height = 32
                         })

            ' A 100 percent width lets the title take the whole row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                             .Control = _cfg.Fields.HeaderPanelTitleLabel,
                             .WidthSizeType = SizeType.Percent,
                             .Width = 100
                          })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                             .HeightSizeType = SizeType.Absolute,
                             .Height = 32
                         })


            ' ViewRows(1) is valid only because exactly one row was added before this one.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                             .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                             .WidthSizeType = SizeType.Percent,
                             .Width = 100
                          })

            ' Create main content PANEL
            sections.Add(New ViewSection())
            ' Unlike the header, the content section is given no explicit height.
            sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' GetMainPanel is called here, so a new main panel is built on every CreateScreen
            ' call. The 5-pixel left and right padding insets it from the screen edges.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                            .ViewCells = New List(Of ViewCell) From {
                                New ViewCell() With {
                                         .Control = GetMainPanel(),
                                         .Padding = New Padding(5, 0, 5, 0)
                                }
                            }
                          })

            ' The outer panel is tagged SCREEN_PANEL, while the inner columns carry the
            ' HEADER_PANEL and CONTENT_PANEL ids.
            Return New LayoutPanel(sections) With {
                .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
            }
        End Function

        ''' <summary>
        ''' Returns a plain Panel with two sections: the form fields, then the button bar.
        ''' CreateScreen places it inside a single cell.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim sections As New List(Of ViewSection)

            ' Seven rows of 29 pixels make 203, and the column's 10-pixel top and bottom padding
            ' adds 20, giving 223.
            sections.Add(New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 223
            })

            ' Each row below pairs an absolute 130-pixel label cell with a 100 percent input cell
            ' inside this 400-pixel column.
            sections(0).AddViewColumn(New ViewColumn With {
                      .WidthSizeType = SizeType.Absolute,
                      .Width = 400,
                      .Padding = New Padding(10, 10, 10, 10)
                   })

            'TSJTypeID
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })

            ' The 6-pixel bottom padding on every cell leaves 23 of the row's 29 pixels for the
            ' control.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.TSJTypeIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 130,
                .Padding = New Padding(0, 0, 0, 6)
            })

            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.TSJTypeIDComboBox,
                 .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'CountryID
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })

            ' This is the second row, so it is ViewRows(1). Inserting a row above it means
            ' renumbering every later index.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.CountryIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 130,
                .Padding = New Padding(0, 0, 0, 6)
            })

            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.CountryIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'TaxTypeID

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })

            ' The third row is index 2.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.TaxTypeIDComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 130,
                .Padding = New Padding(0, 0, 0, 6)
            })

            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.TaxTypeIDComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            'Tax Date
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })

            ' The date picker row is index 3, following the same label/input pattern.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.TaxDateDatePicker_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 130,
                .Padding = New Padding(0, 0, 0, 6)
            })

            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
               .Control = _cfg.Fields.TaxDateDatePicker,
               .WidthSizeType = SizeType.Percent,
               .Width = 100,
               .Padding = New Padding(0, 0, 0, 6)
           })

            'TaxPaymentTypeID

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })

            ' The payment type row is index 4.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
              .Control = _cfg.Fields.TaxPaymentTypeIDComboBox_Label,
              .WidthSizeType = SizeType.Absolute,
              .Width = 130,
              .Padding = New Padding(0, 0, 0, 6)
          })

            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
              .Control = _cfg.Fields.TaxPaymentTypeIDComboBox,
              .WidthSizeType = SizeType.Percent,
              .Width = 100,
              .Padding = New Padding(0, 0, 0, 6)
          })

            'CurrencyType
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })

            ' The currency row is index 5.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
             .Control = _cfg.Fields.CurrencyIDComboBox_Label,
             .WidthSizeType = SizeType.Absolute,
             .Width = 130,
             .Padding = New Padding(0, 0, 0, 6)
         })

            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
             .Control = _cfg.Fields.CurrencyIDComboBox,
             .WidthSizeType = SizeType.Percent,
             .Width = 100,
             .Padding = New Padding(0, 0, 0, 6)
         })

            'TaxAmt

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })

            ' The tax amount row is index 6, the last of the seven counted in the 223-pixel
            ' section height.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.TaxAmtTextBox_Label,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 130,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.TaxAmtTextBox,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            ' The separator row (5) and the button row (40) make 45, and the column's 10-pixel
            ' bottom padding brings the total to 55.
            sections.Add(New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 55
            })

            ' No width is set, and the padding is 5 left and right with 10 at the bottom.
            sections(1).AddViewColumn(New ViewColumn With {
                    .Padding = New Padding(5, 0, 5, 10)
                })

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 5
                })

            ' The separator has the whole 5-pixel row to itself.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                    .Control = New Separator()
                })

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 40
                })

            ' This empty cell has no control and no width, and it is added ahead of the three
            ' 100-pixel buttons.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())

            ' Buttons appear left to right in the order they are added: Delete, Cancel, Save. The
            ' 10-pixel top padding lowers each button within the 40-pixel row, and the 10-pixel
            ' right padding spaces it from the next button.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.MainDeleteButton,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 100,
                    .Padding = New Padding(0, 10, 10, 0)
                })
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.MainCancelButton,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 100,
                    .Padding = New Padding(0, 10, 10, 0)
                })
            ' Save, the last cell, has no right padding, so it ends at the column's own 5-pixel
            ' padding.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.MainSaveButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
               .Padding = New Padding(0, 10, 0, 0)
            })

            ' This Panel is not a LayoutPanel; CreateScreen wraps it in a content cell.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
        End Function
    End Class

End Namespace
