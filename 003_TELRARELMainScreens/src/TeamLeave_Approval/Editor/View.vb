' Builds the layout of a leave editor screen as nested sections, columns, rows and cells, and
' places controls that the Configuration supplies through its Fields. CreateScreen stacks an
' 88-pixel header holding a title and a subtitle above a content section. It calls GetMainPanel to
' fill that content section. GetMainPanel lays out a 426-pixel field area in two fixed-width
' columns of label and text-box rows, then adds a 55-pixel strip with Cancel and Save buttons. The
' only state kept is the configuration given to the constructor, and every field control comes
' from it; the view creates only the layout objects and the separators.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace TeamLeave_Approval.Editor


    ''' <summary>
    ''' Turns a Configuration into layout objects. It reads _cfg.Fields each time a screen is
    ''' requested and keeps none of the layout it returns.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Set once in the constructor and never replaced. If it is Nothing, the error shows up
        ''' only when CreateScreen reads Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds the whole screen and wraps it in a LayoutPanel tagged SCREEN_PANEL. GetMainPanel
        ''' runs inside this call, so each call gets new sections, rows and separators. The field
        ''' controls placed in them, however, are the same configuration instances every time.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Sections are reached below by their list index, so the header has to be added first
            ' to become sections(0), and the content second to become sections(1).
            Dim sections As List(Of ViewSection) = New List(Of ViewSection)
            ' 88 pixels leaves room for the header's content: two 32-pixel rows make 64, and the
            ' column's 10-pixel top and bottom padding brings that to 84, leaving 4 pixels spare.
            sections.Add(New ViewSection() With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 88
            })
            ' The header column carries the HEADER_PANEL id and takes its back and fore colors
            ' from MAINFORMSV, not from values chosen here.
            sections(0).AddViewColumn(New ViewColumn() With {
                      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Padding(10, 10, 10, 10)})
            ' Rows are addressed by index straight after they are added. ViewRows(0) is therefore
            ' this title row, and ViewRows(1) further down is the subtitle row. Putting a row
            ' between them means renumbering every later index.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32})
            ' The title label gets a single cell at 100 percent width, so it has the row to
            ' itself; the subtitle row below repeats this pattern.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                      .Control = _cfg.Fields.HeaderPanelTitleLabel,
                      .WidthSizeType = SizeType.Percent,
                      .Width = 100})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                      .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                      .WidthSizeType = SizeType.Percent,
                      .Width = 100})
            ' The content section is added with no size type or height, so its size comes from the
            ' ViewSection defaults rather than a fixed value like the header's 88.
            sections.Add(New ViewSection())
            ' CONTENT_PANEL, HEADER_PANEL and SCREEN_PANEL are the only ids given to layout parts
            ' in this class. Nothing inside GetMainPanel gets one.
            sections(1).AddViewColumn(New ViewColumn() With {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
            })
            ' Built with an initializer list instead of AddViewRow. The row holds one cell whose
            ' control is the panel from GetMainPanel, inset 5 pixels on the left and right.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = GetMainPanel(),
                        .Padding = New Padding(5, 0, 5, 0)
                    }
                }
            })
            ' The list order of the sections, header then content, is the order handed to the
            ' LayoutPanel.
            Dim screenPanel As LayoutPanel = New LayoutPanel(sections) With {
                .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
            }

            Return screenPanel

        End Function

        ''' <summary>
        ''' Builds the form body as two sections: a 426-pixel field area with a 400-pixel and a
        ''' 270-pixel column side by side, then a 55-pixel button strip. Every height is a fixed
        ''' pixel value, and the row heights are chosen to add up to their section. For example, the
        ''' left column's rows come to 5 × 29 + 261 = 406, and 10 pixels of padding above and below
        ''' make 426.
        ''' </summary>
        Private Function GetMainPanel() As Panels.Panel

            Dim panelDef As List(Of ViewSection) = New List(Of ViewSection)
            ' 426 is both columns' content plus padding. The right column has 14 rows × 29 = 406,
            ' the left has 5 × 29 + 261 = 406, and each adds 10 + 10 padding. A row added to
            ' either column without raising this height breaks that match.
            panelDef.Add(New ViewSection() With {
             .HeightSizeType = sizeType.Absolute,
             .Height = 426})
            ' Left column, 400 pixels wide, with 380 left inside its 10-pixel side padding. Each
            ' labelled row pairs a fixed 100-pixel label with a percent-sized text box.
            panelDef(0).AddViewColumn(New ViewColumn() With {
                .WidthSizeType = sizeType.Absolute,
                .Width = 400,
                   .Padding = New Padding(10, 10, 10, 10)})
            ' Each 29-pixel field row uses cells padded 6 pixels at the bottom, which leaves 23
            ' pixels of height for the label and the text box. Every later field row in both
            ' columns repeats this.
            panelDef(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            ' Labels in this column all use the same fixed 100 pixels, so the text boxes beside
            ' them start at the same horizontal offset in each row.
            panelDef(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.LeaveYearTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.LeaveYearTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.LeaveTypeNameTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.LeaveTypeNameTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            panelDef(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.TeamLeaveTextTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.TeamLeaveTextTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            panelDef(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.WorkingDayCountTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.WorkingDayCountTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            ' Index 4 holds only a separator. It divides the four single-line fields above (year,
            ' type, text, working-day count) from the warning text below.
            panelDef(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                .Control = New Separators.Separator(),
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            ' Index 5 takes the rest of the column: 406 − 5 × 29 = 261 pixels, much taller than
            ' any other row, to give the warning text room.
            panelDef(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 261})
            ' Keeps the 100-pixel label width of the rows above. The text box beside it gets the
            ' 261-pixel row height minus its 6-pixel bottom padding, 255 pixels.
            panelDef(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.WarningTextTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.WarningTextTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            ' Right column, 270 pixels wide. With 10 pixels of padding on each side, 250 pixels
            ' remain, and each label takes a fixed 230 of them. Its 14 rows of 29 pixels fill
            ' exactly the 406 pixels inside the section padding.
            panelDef(0).AddViewColumn(New ViewColumn() With {
                .WidthSizeType = sizeType.Absolute,
                .Width = 270,
                   .Padding = New Padding(10, 10, 10, 10)})
            ' Row indexes start again at 0 here, because ViewRows belongs to each column;
            ' ViewColumns(1) must be used throughout this block.
            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            ' Right-column labels are fixed at 230 pixels in every labelled row, so the value
            ' boxes beside them line up vertically.
            panelDef(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.LeaveAllowanceTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 230,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.LeaveAllowanceTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.TeamHolidayAllowanceTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 230,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.TeamHolidayAllowanceTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            ' Separators sit at indexes 2, 6 and 10. They split the column into four groups:
            ' indexes 0–1 for the two allowances, 3–5 for total, approved and remaining, 7–9 for
            ' the same three to date, and 11–13 for sick leave.
            panelDef(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {
                .Control = New Separators.Separator(),
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            ' Index 3 starts the total, approved and remaining group. The to-date group at 7–9 and
            ' the sick-leave group at 11–13 follow the same order.
            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.TotalLeaveAllowanceTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 230,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.TotalLeaveAllowanceTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.ApprovedLeaveDaysTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 230,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.ApprovedLeaveDaysTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.RemainingLeaveAllowanceTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 230,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.RemainingLeaveAllowanceTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {
                .Control = New Separators.Separator(),
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            ' Index 7 begins the to-date group after the separator at index 6.
            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.TotalLeaveToDateAllowanceTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 230,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.TotalLeaveToDateAllowanceTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.ApprovedLeaveToDateDaysTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 230,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.ApprovedLeaveToDateDaysTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.RemainingLeaveToDateAllowanceTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 230,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.RemainingLeaveToDateAllowanceTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell() With {
                .Control = New Separators.Separator(),
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            ' Index 11 begins the sick-leave group. Its last row, index 13, ends at 14 × 29 = 406
            ' pixels, the bottom of the column's inner area.
            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.SickLeaveAllowanceTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 230,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.SickLeaveAllowanceTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.ApprovedSickDaysTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 230,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.ApprovedSickDaysTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            panelDef(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 29})
            panelDef(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.RemainingSickLeaveAllowanceTextBox_Label,
                .WidthSizeType = sizeType.Absolute,
                .Width = 230,
                .Padding = New Padding(0, 0, 0, 6)
                   })
            panelDef(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell() With {
                   .Control = _cfg.Fields.RemainingSickLeaveAllowanceTextBox,
                .WidthSizeType = sizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
                   })

            ' The button strip is 55 pixels: a 5-pixel separator row and a 40-pixel button row
            ' make 45, and the column's 10-pixel bottom padding brings it to 55.
            panelDef.Add(New ViewSection() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 55})
            ' Padding (5, 0, 5, 10) is left, top, right, bottom. No width is set, so the column's
            ' width comes from defaults rather than the 400 + 270 = 670 pixels of the two columns
            ' above.
            panelDef(1).AddViewColumn(New ViewColumn() With {
                .Padding = New Padding(5, 0, 5, 10)})
            panelDef(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 5})
            ' This separator cell sets no size type, width or padding, unlike the separators in
            ' the field columns, so its sizing comes entirely from ViewCell defaults.
            panelDef(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = New Separators.Separator()
            })
            panelDef(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = sizeType.Absolute,
                .Height = 40})
            ' An empty cell with no control and no size settings comes first in the row, so the
            ' two buttons follow it. Each button claims only its fixed 100 pixels.
            panelDef(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            ' Cancel comes before Save. Its padding (0, 10, 10, 0) puts 10 pixels above it,
            ' leaving 30 of the row's 40 pixels for the button, and 10 pixels to its right as the
            ' gap before Save.
            panelDef(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                      .Control = _cfg.Fields.MainCancelButton,
                        .WidthSizeType = sizeType.Absolute,
                      .Width = 100,
                      .Padding = New Padding(0, 10, 10, 0)})

            ' Save has only the 10-pixel top padding. It therefore shares Cancel's top edge and
            ' 30-pixel height and has no right-hand gap inside its own cell.
            panelDef(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                      .Control = _cfg.Fields.MainSaveButton,
 .WidthSizeType = sizeType.Absolute,
                      .Width = 100,
                      .Padding = New Padding(0, 10, 0, 0)})

            ' Both sections, field area then button strip, become one Panel. CreateScreen places
            ' that Panel as the single control of its content cell.
            Dim panel As Panels.Panel = New Panels.Panel(panelDef)
            Return panel
        End Function

    End Class


End Namespace
