' Builds the layout tree for an identity editor screen out of nested lists of ViewSection,
' ViewColumn, ViewRow and ViewCell, and hands back the root LayoutPanel. CreateScreen produces a
' fixed-height header holding a title and a subtitle, then a content section whose only cell is
' the panel returned by GetMainPanel. GetMainPanel lays out ten label-and-input rows, five for the
' filer and five for the spouse, above a separator and a cancel/save button row. Every input,
' label and button comes from the Fields of the Configuration passed to the constructor, so this
' class only positions controls and never creates or binds them, apart from one separator.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants.View

Namespace TaxReturn_StateFilingIdentity.Editor

    ''' <summary>
    ''' Positions controls owned by a Configuration; it holds no layout state between calls, so each
    ''' CreateScreen call builds a fresh tree around the same control instances.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Source of every control placed on the screen; it is read on each build and never
        ''' replaced after construction.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The configuration must already expose its Fields controls, because CreateScreen reads
        ''' them directly while building cells.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Assembles a two-section screen: header first, then content. The content cell calls
        ''' GetMainPanel, so the form body is rebuilt every time this runs.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' The header height of 88 fits its contents: two rows of 32 plus the column's top and
            ' bottom padding of 10 each gives 32 + 32 + 10 + 10 = 84, which leaves 4 spare.
            Dim tlSections = New List(Of ViewSection) From
        {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
        }

            ' The column takes its colours from MAINFORMSV, so the header follows the
            ' application's colour settings rather than fixed values here, and it is tagged with
            ' the HEADER_PANEL id.
            tlSections(0).AddViewColumn(New ViewColumn() With {
            .Id = HEADER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10, 10, 10, 10)
        })

            ' Rows are reached by position afterward, so each AddViewRow must come before the
            ' ViewRows(n) that fills it; this is row 0.
            tlSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})

            ' A 100 percent width lets the title label span the whole row, because it is the row's
            ' only cell.
            tlSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                                      {
                                          .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                          .WidthSizeType = SizeType.Percent,
                                          .Width = 100
                                      })

            ' Row 1 has the same 32-high shape and holds the subtitle directly under the title.
            tlSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})

            tlSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With
                                      {
                                          .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                          .WidthSizeType = SizeType.Percent,
                                          .Width = 100
                                      })

            ' Unlike the header, this section sets no size type or height, so its sizing is left
            ' to ViewSection's defaults.
            tlSections.Add(New ViewSection())

            ' The column id CONTENT_PANEL distinguishes this area from the header and from the
            ' root SCREEN_PANEL.
            tlSections(1).AddViewColumn(New ViewColumn() With {.Id = CONTENT_PANEL})
            ' This row is built in a single step by assigning a ready ViewCells list, instead of
            ' the AddViewRow-then-index pattern used elsewhere, so it needs no ViewRows(0) lookup.
            tlSections(1).ViewColumns(0).AddViewRow(New ViewRow() With
        {
            .ViewCells = New List(Of ViewCell) From
                {
                    New ViewCell() With
                    {
                        .Control = GetMainPanel(),
                        .Padding = New Padding(5, 0, 5, 0)
                    }
                }
        })

            ' The root panel is tagged SCREEN_PANEL and owns both sections in the order added:
            ' header above content.
            Return New LayoutPanel(tlSections) With {.Id = SCREEN_PANEL}

        End Function


#Region "MAIN PANEL"
        ''' <summary>
        ''' Builds the form body. Rows are filled by index in the same order they are added, so
        ''' putting a new field in the middle means shifting every later ViewRows(n) index by one.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            ' The height 310 is derived: ten rows of 29 make 290, and the column's top and bottom
            ' padding of 10 each bring it to 290 + 10 + 10 = 310. Adding or removing a field row
            ' calls for changing this by 29.
            Dim tlSections = New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 310}}
            ' With the fixed width of 300 and 10 padding on each side, a row has 280 inside, and
            ' each label cell claims an absolute 150 of that.
            tlSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 300, .Padding = New Padding(10, 10, 10, 10)})

            'IdentityIdentityTypeID
            tlSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each field row pairs a fixed 150-wide label with an input sized by percent. The
            ' bottom padding of 6 inside a 29-high row leaves 23 for the control, and every row
            ' below repeats these numbers.
            tlSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                                      {
                                          .Control = _cfg.Fields.IdentityTypeIDComboBox_Label,
                                          .WidthSizeType = SizeType.Absolute,
                                          .Width = 150,
                                          .Padding = New Padding(0, 0, 0, 6)
                                      })
            tlSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                          {
                              .Control = _cfg.Fields.IdentityTypeIDComboBox,
                              .WidthSizeType = SizeType.Percent,
                              .Width = 100,
                              .Padding = New Padding(0, 0, 0, 6)
                          })

            'IdentityIssuingUSStateID
            tlSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 1 places the issuing-state combo box under the identity type.
            tlSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With
                            {
                              .Control = _cfg.Fields.IdentityIssuingUSStateIDComboBox_Label,
                              .WidthSizeType = SizeType.Absolute,
                              .Width = 150,
                              .Padding = New Padding(0, 0, 0, 6)
                          })
            tlSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With
                            {
                              .Control = _cfg.Fields.IdentityIssuingUSStateIDComboBox,
                              .WidthSizeType = SizeType.Percent,
                              .Width = 100,
                              .Padding = New Padding(0, 0, 0, 6)
                          })

            'IdentityIssueDate
            tlSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 2 holds the issue-date picker, keeping the same 150 and 6 sizes so the labels
            ' line up in one column.
            tlSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With
                                      {
                                          .Control = _cfg.Fields.IdentityIssueDateDatePicker_Label,
                                          .WidthSizeType = SizeType.Absolute,
                                          .Width = 150,
                                          .Padding = New Padding(0, 0, 0, 6)
                                      })
            tlSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With
                             {
                                 .Control = _cfg.Fields.IdentityIssueDateDatePicker,
                                 .WidthSizeType = SizeType.Percent,
                                 .Width = 100,
                                 .Padding = New Padding(0, 0, 0, 6)
                             })

            'IdentityExpiryDate
            tlSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 3 holds the expiry-date picker, directly after the issue date.
            tlSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With
                                      {
                                          .Control = _cfg.Fields.IdentityExpiryDateDatePicker_Label,
                                          .WidthSizeType = SizeType.Absolute,
                                          .Width = 150,
                                          .Padding = New Padding(0, 0, 0, 6)
                                      })
            tlSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With
                             {
                                 .Control = _cfg.Fields.IdentityExpiryDateDatePicker,
                                 .WidthSizeType = SizeType.Percent,
                                 .Width = 100,
                                 .Padding = New Padding(0, 0, 0, 6)
                             })

            'IdentityNo
            tlSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 4 holds the identity number text box and ends the filer's group of five rows.
            tlSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With
                            {
                              .Control = _cfg.Fields.IdentityNoTextBox_Label,
                              .WidthSizeType = SizeType.Absolute,
                              .Width = 150,
                              .Padding = New Padding(0, 0, 0, 6)
                          })
            tlSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With
                            {
                              .Control = _cfg.Fields.IdentityNoTextBox,
                              .WidthSizeType = SizeType.Percent,
                              .Width = 100,
                              .Padding = New Padding(0, 0, 0, 6)
                          })

            'SpouseIdentityTypeID
            tlSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Rows 5 to 9 repeat rows 0 to 4 field for field with the spouse's controls, so any
            ' change to one group's sizes usually needs the same change in the other.
            tlSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With
                            {
                              .Control = _cfg.Fields.SpouseIdentityTypeIDComboBox_Label,
                              .WidthSizeType = SizeType.Absolute,
                              .Width = 150,
                              .Padding = New Padding(0, 0, 0, 6)
                          })
            tlSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With
                            {
                              .Control = _cfg.Fields.SpouseIdentityTypeIDComboBox,
                              .WidthSizeType = SizeType.Percent,
                              .Width = 100,
                              .Padding = New Padding(0, 0, 0, 6)
                          })

            'SpouseIdentityIssuingUSStateID
            tlSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 6 is the spouse's issuing-state combo box, the counterpart of row 1.
            tlSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With
                            {
                              .Control = _cfg.Fields.SpouseIdentityIssuingUSStateIDComboBox_Label,
                              .WidthSizeType = SizeType.Absolute,
                              .Width = 150,
                              .Padding = New Padding(0, 0, 0, 6)
                          })
            tlSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With
                            {
                              .Control = _cfg.Fields.SpouseIdentityIssuingUSStateIDComboBox,
                              .WidthSizeType = SizeType.Percent,
                              .Width = 100,
                              .Padding = New Padding(0, 0, 0, 6)
                          })

            'SpouseIdentityIssueDate
            tlSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 7 is the spouse's issue-date picker, the counterpart of row 2.
            tlSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With
                                      {
                                          .Control = _cfg.Fields.SpouseIdentityIssueDateDatePicker_Label,
                                          .WidthSizeType = SizeType.Absolute,
                                          .Width = 150,
                                          .Padding = New Padding(0, 0, 0, 6)
                                      })
            tlSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With
                             {
                                 .Control = _cfg.Fields.SpouseIdentityIssueDateDatePicker,
                                 .WidthSizeType = SizeType.Percent,
                                 .Width = 100,
                                 .Padding = New Padding(0, 0, 0, 6)
                             })
            'SpouseIdentityExpiryDate
            tlSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 8 is the spouse's expiry-date picker, the counterpart of row 3.
            tlSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With
                                      {
                                          .Control = _cfg.Fields.SpouseIdentityExpiryDateDatePicker_Label,
                                          .WidthSizeType = SizeType.Absolute,
                                          .Width = 150,
                                          .Padding = New Padding(0, 0, 0, 6)
                                      })
            tlSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With
                             {
                                 .Control = _cfg.Fields.SpouseIdentityExpiryDateDatePicker,
                                 .WidthSizeType = SizeType.Percent,
                                 .Width = 100,
                                 .Padding = New Padding(0, 0, 0, 6)
                             })
            'SpouseIdentityNo
            tlSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 9 is the last field row, and its index must stay 9 to match the tenth AddViewRow
            ' above.
            tlSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With
                            {
                              .Control = _cfg.Fields.SpouseIdentityNoTextBox_Label,
                              .WidthSizeType = SizeType.Absolute,
                              .Width = 150,
                              .Padding = New Padding(0, 0, 0, 6)
                          })
            tlSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With
                            {
                              .Control = _cfg.Fields.SpouseIdentityNoTextBox,
                              .WidthSizeType = SizeType.Percent,
                              .Width = 100,
                              .Padding = New Padding(0, 0, 0, 6)
                          })
            ' The command section height of 55 matches its contents: a 5-high separator row plus a
            ' 40-high button row plus the column's bottom padding of 10 gives 5 + 40 + 10 = 55.
            tlSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})

            'Command Buttons
            tlSections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            ' The 5-high row exists only to hold the separator line between the fields and the
            ' buttons.
            tlSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' The separator is created here, not taken from the configuration, so it is the only
            ' control this class owns.
            tlSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})

            tlSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell with no control and no width settings takes the first slot of the row,
            ' ahead of the two fixed 100-wide buttons.
            tlSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Top padding of 10 inside the 40-high row leaves 30 for the button, and right padding
            ' of 10 keeps a gap between cancel and save.
            tlSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With
                                      {
                                          .Control = _cfg.Fields.MainCancelButton,
                                          .WidthSizeType = SizeType.Absolute,
                                          .Width = 100,
                                          .Padding = New Padding(0, 10, 10, 0)
                                      })
            ' Save is added last and has no right padding, so it sits at the end of the row right
            ' after cancel.
            tlSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With
                                      {
                                          .Control = _cfg.Fields.MainSaveButton,
                                          .WidthSizeType = SizeType.Absolute,
                                          .Width = 100,
                                          .Padding = New Padding(0, 10, 0, 0)
                                      })

            ' Unlike the screen root, this panel gets no Id; CreateScreen places it inside the
            ' CONTENT_PANEL column with 5 of horizontal padding on each side.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(tlSections)

        End Function
#End Region

    End Class
End Namespace
