' Builds the layout tree for a self-employment editor screen. Every input, label and button is
' taken from the configuration's Fields object; nothing is created here except the layout nodes
' and one separator. CreateScreen stacks a fixed-height header over a content section, and
' GetMainPanel supplies that content as a second, nested layout holding the form rows and a button
' bar. Cells are addressed by position (sections(i).ViewColumns(0).ViewRows(n)), so each index
' must equal the number of items already added at that level.
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants

Namespace TaxSelfEmployment_NonUS.Editor
Public Class View

  ''' <summary>
  ''' Holds the configuration whose Fields supply every control placed on the screen; it is set once
  ''' in the constructor and only read afterwards.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Returns the outer screen: section 0 is the coloured header with title and subtitle, and
  ''' section 1 is the content area wrapping the panel from GetMainPanel. The constant class is
  ''' written as RalnoRo.WinForms.Constants.View because, inside this class, a bare View would
  ''' resolve to this class itself.
  ''' </summary>
  Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

    Dim sections As New List(Of ViewSection)

    ' Only the header section gets an absolute height (88 pixels); the content section added later
    ' sets no height, so it uses whatever default ViewSection has.
    sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})

    ' Header colours come from MAINFORMSV, and the 10-pixel padding on all sides is set on the
    ' column, not on the rows inside it.
    sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
    ' Each AddViewRow appends, so this row is ViewRows(0) and the next one is ViewRows(1); the
    ' title cell's 100 percent width gives it the full row.
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

    ' Second section of the outer screen, so it is sections(1); it carries the CONTENT_PANEL id
    ' where the header carries HEADER_PANEL.
    sections.Add(New ViewSection)
    sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
    ' GetMainPanel runs on every CreateScreen call and builds new layout nodes, but it places the
    ' same control instances from _cfg.Fields each time. The 5-pixel left and right padding insets
    ' the whole form from the screen edges.
    sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                            New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

    ' The result is returned by assigning to the function name; the finished LayoutPanel takes the
    ' whole section list and is tagged with SCREEN_PANEL.
    CreateScreen = New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

  End Function

  ''' <summary>
  ''' Builds the form body as two sections: a fixed-size block of 14 label-and-input rows, then a
  ''' 55-pixel bar with a separator and the Delete, Cancel and Save buttons. The return type is
  ''' fully qualified so it is not mistaken for the WinForms Panel, which is in scope here because
  ''' Padding and SizeType are used unqualified.
  ''' </summary>
  Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

    Dim sections As New List(Of ViewSection)
    ' The height fits the rows exactly: twelve 29-pixel rows (348) plus two 145-pixel rows (290)
    ' make 638, and adding the column's 10 pixels of top and bottom padding gives 658, which is
    ' 668 - 10. Changing any row height means changing this figure too.
    sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 668 - 10})
    ' One 700-pixel column holds every form row, so the fixed cell widths in each row below share
    ' that width.
    sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 700, .Padding = New Padding(10, 10, 10, 10)})

    ' Rows are numbered by insertion order from 0 to 13. Inserting a row in the middle means
    ' renumbering every later ViewRows(n) index, or cells will land in the wrong row.
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    ' Each label cell is 190 pixels wide, so inputs start at the same x position in every row; the
    ' 6-pixel bottom padding leaves a gap between rows.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BusinessNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    ' A single 100 percent cell after a fixed label takes whatever width the label leaves.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BusinessNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BusinessActivityAreaIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BusinessActivityAreaIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BusinessActivityIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BusinessActivityIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OtherBusinessActivityNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OtherBusinessActivityNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TSJTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TSJTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)})

    ' This row and row 13 are 145 pixels tall instead of 29, leaving room for the multi-line
    ' address and notes fields.
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 145})
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FullAddressTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FullAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    ' A third cell of 37 pixels holds the edit button to the right of the address box, with 6
    ' pixels of left padding separating it from the box.
    sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditAddressButton, .WidthSizeType = SizeType.Absolute, .Width = 37,
                                                                            .Padding = New Padding(6, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IncomeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    ' Row 6 packs income, its currency, an exchange rate and a USD local-tax value into one line.
    ' Its fixed widths are 190 + 80 + 80 + 45 + 45 + 50 = 490 pixels, and the last cell takes what
    ' is left.
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrencyIDComboBox, .WidthSizeType = SizeType.Absolute, .Width = 80,
                                                                           .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IncomeTextBox, .WidthSizeType = SizeType.Absolute, .Width = 80,
                                                                           .Padding = New Padding(0, 0, 0, 6)})

    ' The 15-pixel left padding on this label, and on the USD label after it, visually separates
    ' each label/value pair from the pair before it.
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExchangeRate1TextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 45,
                                                                            .Padding = New Padding(15, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExchangeRate1TextBox, .WidthSizeType = SizeType.Absolute, .Width = 45,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.USDLocalTaxTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50,
                                                                            .Padding = New Padding(15, 0, 0, 6)})
    ' Only this cell in row 6 is sized by percent, so it is the one that stretches or shrinks with
    ' the column.
    sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.USDLocalTaxTextBox, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PriorYearIncomeUSDTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.PriorYearIncomeUSDTextBox, .WidthSizeType = SizeType.Absolute, .Width = 80,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    ' A cell with no control but a 100 percent width takes the leftover space, so the 80-pixel
    ' prior-year box keeps its fixed width and does not stretch; rows 8 and 9 end the same way.
    sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExpenseYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    ' Yes/no answer combos are fixed at 160 pixels here and in rows 9 and 12.
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExpenseYNAnswerIDComboBox, .WidthSizeType = SizeType.Absolute, .Width = 160,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocalTaxYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                                 .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocalTaxYNAnswerIDComboBox, .WidthSizeType = SizeType.Absolute, .Width = 160,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    ' Row 10 uses the same cell widths and paddings as row 6 (190, 80, 80, 45, 45, 50, then a
    ' percent cell), so its columns line up under row 6. Here the currency appears as a text box,
    ' and the pairs are local tax and USD income.
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocalTaxTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrencyCodeTextBox, .WidthSizeType = SizeType.Absolute, .Width = 80,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocalTaxTextBox, .WidthSizeType = SizeType.Absolute, .Width = 80,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExchangeRateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 45,
                                                                            .Padding = New Padding(15, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExchangeRateTextBox, .WidthSizeType = SizeType.Absolute, .Width = 45,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.USDIncomeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50,
                                                                           .Padding = New Padding(15, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.USDIncomeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                           .Padding = New Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    ' The date picker gets the whole remaining row width through a 100 percent cell, like the text
    ' boxes in rows 0 to 4.
    sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StartDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StartDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                           .Padding = New Padding(0, 0, 0, 6)})

    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UsedHomeYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UsedHomeYNAnswerIDComboBox, .WidthSizeType = SizeType.Absolute, .Width = 160,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    ' Row 12 mixes fixed and stretching cells: 190 + 160 + 100 + 120 = 570 fixed pixels. The two
    ' square-footage boxes are both 100 percent cells, so they divide the remainder between them.
    sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HomeSqFtTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100,
                                                                            .Padding = New Padding(15, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HomeSqFtTextBox, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BusinessSqFtTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120,
                                                                            .Padding = New Padding(15, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BusinessSqFtTextBox, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)})

    ' Second 145-pixel row; the notes box fills the rest of the row after its 190-pixel label.
    sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 145})
    sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190,
                                                                            .Padding = New Padding(0, 0, 0, 6)})
    sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100,
                                                                           .Padding = New Padding(0, 0, 0, 6)})

    ' The button bar's height matches its contents: a 5-pixel separator row plus a 40-pixel button
    ' row plus 10 pixels of bottom column padding make 55.
    sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
    sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
    sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
    ' The Separator is created here rather than taken from _cfg.Fields, so each call to
    ' GetMainPanel makes a new one.
    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator()})

    sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
    ' This cell has no control and no size settings. Placed before the buttons, it takes the space
    ' to their left, so the three 100-pixel buttons line up against the right edge.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
    ' Buttons run in the order Delete, Cancel, Save. Each has 10 pixels of top padding, and each
    ' but the last has 10 pixels of right padding to space it from the next.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
    ' Save is last, so it has no right padding and ends flush with the column's inner edge.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

    ' Returns a plain Panel, not a LayoutPanel, built from both sections; CreateScreen places it
    ' in a single content cell.
    GetMainPanel = New RalnoRo.WinForms.Layout.Panels.Panel(sections)

  End Function
End Class
End Namespace
