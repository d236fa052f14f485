' Builds the editor screen as a tree of sections, columns, rows and cells from the
' RalnoRo.WinForms layout library, placing controls it reads from a Configuration object.
' CreateScreen produces the outer screen: a fixed-height header with a title and subtitle, then a
' content section whose single cell holds the panel returned by GetMainPanel. GetMainPanel lays
' out ten label-and-input rows in a fixed-width column, then a separator and a button row with
' Cancel and Save. The only state is the configuration passed to the constructor; the separator is
' the only control this code creates itself.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace TaxReturn_Client.Editor
    ''' <summary>
    ''' Holds nothing but the configuration; all layout work happens when CreateScreen is called,
    ''' and CreateScreen calls GetMainPanel to build the content.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Source of every placed control except the separator; read through its Fields member each
        ''' time a cell is built.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The argument is stored without any check, so a Nothing configuration only fails later,
        ''' when CreateScreen first reads _cfg.Fields.
        ''' </summary>
        Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns a LayoutPanel with two sections: a header fixed at 88 pixels and a content
        ''' section created with no size settings, so its sizing is left to the ViewSection
        ''' defaults.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The 88-pixel height fits the header column: two 32-pixel rows give 64, plus 10 top
            ' and 10 bottom padding gives 84, leaving 4 pixels spare.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 88
                }
            }

            ' The header column carries the HEADER_PANEL id and takes its colours from MAINFORMSV,
            ' so the header follows the application colour and foreground colour.
            sections(0).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })

            ' Rows are addressed by position, so ViewRows(0) below refers to the row added here;
            ' the add must come before the index is used.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 32
            })

            ' A single cell at 100 percent width, so the title is the only control in its row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 32
            })

            ' Index 1 is the second row added to this column, the one created just above, and
            ' holds the subtitle.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })

            ' The content section has no height settings, unlike the fixed header above it.
            sections.Add(New ViewSection())

            sections(1).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
            })

            ' The row is built with its cell list inline rather than added and then filled;
            ' calling GetMainPanel here means the whole form panel is built while the screen is
            ' built.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = GetMainPanel(),
                        .Padding = New Padding(5, 0, 5, 0)
                    }
                }
            })

            ' The screen panel gets the SCREEN_PANEL id; the header and content columns carry the
            ' HEADER_PANEL and CONTENT_PANEL ids.
            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the form as two sections: a 310-pixel section with ten field rows, then a
        ''' 55-pixel section with a separator and the buttons; every call builds a new Panel.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            ' The 310 height matches the rows: ten rows of 29 pixels give 290, plus 10 top and 10
            ' bottom padding on the column gives 310, so adding a row means raising this height.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 310
                }
           }

            ' The column is 400 pixels wide; inside its 10-pixel side padding 380 remain, and with
            ' 140 taken by each label, 240 are left for the 100-percent input cell.
            sections(0).AddViewColumn(New ViewColumn With {
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 400,
                    .Padding = New Padding(10, 10, 10, 10)
                })

            ' Every field row is 29 pixels high, and each cell in it has 6 pixels of bottom
            ' padding, which leaves 23 pixels for the control and spaces the rows apart.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29
                })

            ' Labels use a fixed 140-pixel width, so every input starts at the same horizontal
            ' position.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.FirstNameTextBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 140,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.FirstNameTextBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            ' The hard-coded row indices must match the order of AddViewRow calls; inserting a row
            ' in the middle means renumbering every later ViewRows index.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29
                })

            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.MiddleNameTextBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 140,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.MiddleNameTextBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29
                })

            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.LastNameTextBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 140,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.LastNameTextBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29
                })

            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.EmailAddressTextBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 140,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.EmailAddressTextBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29
                })

            ' The phone code combo box and the phone number box sit in separate rows, indices 4
            ' and 5, each with its own label.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.PhoneCodeCountryIDComboBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 140,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.PhoneCodeCountryIDComboBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29
                })

            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.PhoneNoTextBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 140,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.PhoneNoTextBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29
                })

            ' Row 6 holds the composite social security number box; its placement follows the same
            ' label-then-input pattern.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.CompositeSocialSecurityNoTextBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 140,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.CompositeSocialSecurityNoTextBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29
                })

            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.SexIDComboBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 140,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.SexIDComboBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29
                })

            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.BirthDateDatePicker_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 140,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.BirthDateDatePicker,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 29
                })

            ' Row 9 is the tenth and last field row, which the 310-pixel section height accounts
            ' for.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.OccupationTextBox_Label,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 140,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
                    .Control = _cfg.Fields.OccupationTextBox,
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(0, 0, 0, 6)
                })

            ' The 55 height comes from the rows below: a 5-pixel separator row and a 40-pixel
            ' button row give 45, plus the column's 10-pixel bottom padding gives 55.
            sections.Add(New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 55
            })

            sections(1).AddViewColumn(New ViewColumn With {
           .Padding = New Padding(5, 0, 5, 10)
       })

            ' A 5-pixel row whose only cell holds a Separator created here rather than taken from
            ' the configuration.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
               .HeightSizeType = Windows.Forms.SizeType.Absolute,
               .Height = 5
           })

            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = New Separator()
            })

            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
               .HeightSizeType = Windows.Forms.SizeType.Absolute,
               .Height = 40
           })

            ' An empty cell with no control or width settings comes first in the button row, ahead
            ' of the two fixed 100-pixel button cells.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())

            ' Cancel has 10 pixels of right padding to keep a gap before Save, and 10 pixels of
            ' top padding, which leaves 30 of the row's 40 pixels.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.MainCancelButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 10, 0)
            })

            ' Save is the last cell in the row and has no right padding; its top padding matches
            ' Cancel, so the two line up.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.MainSaveButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 0, 0)
            })

            ' Returns a plain Panel with no Id, unlike the LayoutPanel that CreateScreen returns
            ' with the SCREEN_PANEL id.
            Return New Panel(sections)
        End Function
    End Class
End Namespace
