' Builds the Editor screen's layout as a tree of sections, columns, rows and cells, and fills the
' cells with controls read from the configuration's Fields. CreateScreen makes the outer screen
' panel from two vertical sections: a fixed 88-high header holding the title and subtitle labels,
' and a content section whose single cell holds the panel that GetMainPanel builds. GetMainPanel
' lays out eleven label-and-input rows in a fixed 700-wide column, followed by a footer with a
' separator and the Delete, Cancel and Save buttons. Both methods read the Configuration stored by
' the constructor, and apart from the separator no control is created here; each one comes from
' _cfg.Fields.
Imports RalnoRo.WinForms.Controls.General
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Behaviors
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports Telerik.WinControls.UI

Namespace TaxSelfEmployment_US.Editor

    ''' <summary>
    ''' Builds layout only and handles no events or data. The same Configuration instance feeds both
    ''' the outer screen and the nested main panel, so every control placed here is one of the
    ''' instances held by _cfg.Fields.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Set once in the constructor and read by both layout methods, only through its Fields
        ''' member. A Nothing value is not rejected here; it surfaces as a NullReferenceException at
        ''' the first _cfg.Fields access inside CreateScreen.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration, so constructing a View is cheap. The layout is built
        ''' later, on each call to CreateScreen.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            ' No copy is made: the view keeps a reference to the caller's configuration object.
            _cfg = config
        End Sub

        ''' <summary>
        ''' Creates screen view.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' List order is vertical order. The rest of the method addresses sections by index (0
            ' = header, 1 = content), so each Add must happen before its index is used, and
            ' inserting a section earlier would shift every later index.
            Dim sections = New List(Of ViewSection) 'Creates list of sections (for vertical placing of panels).

            'Header section.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            ' The header section has exactly one column, and every header row below is added to
            ' ViewColumns(0). The colors come from ApplicationColor and ForeColor, which are
            ' resolved outside this class. Worked number: the two 32-high rows plus 10 top and 10
            ' bottom padding come to 84 of the section's 88.
            sections(0).AddViewColumn(New ViewColumn With {
                                      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, 'ID for the content view columns. (optional)
                                      .BackColor = ApplicationColor, 'Sets the background color of the columns.
                                      .ForeColor = ForeColor, 'Sets the foreground color of the columns.
                                      .Padding = New Padding(10, 10, 10, 10)}) 'Padding for all columns.


            'Header panel.
            '1. row - will contenct header label.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 32}) 'Height of 32.
            ' ViewRows(0) exists only because the AddViewRow call just before it ran. The title is
            ' the only cell in the row, so its 100 percent width gives it the whole row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                          .Control = _cfg.Fields.HeaderPanelTitleLabel, 'Instance of header panel title label.  
                                                          .WidthSizeType = SizeType.Percent,
                                                          .Width = 100})


            '2. row - will contain header subtitle label.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 32})
            ' Index 1 is valid only after the second AddViewRow. Keep each AddViewRow before the
            ' ViewRows(n) access that fills it, here and in GetMainPanel.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                          .Control = _cfg.Fields.HeaderPanelSubTitleLabel, 'Instance of header panel subtitle label.  
                                                          .WidthSizeType = SizeType.Percent,
                                                          .Width = 100})


            'Content panel.  
            'Main content view is a SINGLE PANEL (SCREEN_PANEL). 
            'To create responsive design of screen views and panels, RalnoRo uses RalnoRo.WinForms.Layout.Panels.LayoutPanel. 
            'RalnoRo.WinForms.Layout.Panels.LayoutPanel.PerformLayout() deffers from basic .NET WinForms.Control.PerformLayout() function.
            'It controls position of elements each time when LayoutPanel() is beeing resized.
            'In fact, it calls LayoutPanel.Performlayout() for objects in sections an columns, so platform knows how to change position and size of the panels.
            'In most cases it will automatically adjust the panels of CONTENT_PANEL to new size(when needed).

            'To create content views. Add another section.
            sections.Add(New ViewSection) '2. Section, will divide screen into two areas veritically.

            'Second section will contain only one column, where the only one panel will be stored.
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL}) 'CONTENT_PANEL id will create full sized panel that is designed to contain content panels. 

            'Natural pattern of GUI views is creation of views that HAS 2 parts. Header panel and content panel. Header panel is usually for buttons, images, views, labels. 
            'Content panel is designed to scroll, because it contains the largets numbers of objects views. 
            'To simply use this pattern, in the CONTENT_PANEL is layered(nested) one more column, that will contain editor panel and will scroll if needed.
            'Main Editor Panel should by created as standard panel, so it can grow from initial size to larger in order to fit requested content.

            'Now set the column that will contain the actual panel where the editor controls are located.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                   .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell With {
                                                          .Control = GetMainPanel(), 'main panel.
                                                          .Padding = New Padding(5, 0, 5, 0)}}})

            'Return the new instance of layout panel, as main screen panel.
            'In this case there are 2 sections. First has height of 88, it is HEADER section and second is content section of type auto size.
            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Creates the main content panel for Editor screen.
        ''' </summary>
        Private Function GetMainPanel() As Panel

            ' A separate local list, unrelated to the one in CreateScreen. Worked number for
            ' section 0: rows 1-5 are 5 x 29 = 145, row 6 is 145 (290 so far), rows 7-10 add 4 x
            ' 29 = 116 (406), and row 11 adds 145 for a total of 551. The column's top and bottom
            ' padding of 10 each bring that to exactly the section's 571, so adding or growing a
            ' row means raising the 571 as well.
            Dim sections = New List(Of ViewSection) 'Creates list of sections (for vertical placing of panels).

            'First section will be the first row of main content panels...
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 571})

            'Set foreach row its own columns.
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute,
                                                           .Width = 700,
                                                           .Padding = New Padding(10, 10, 10, 10)})

            'Set rows in columns.
            'Row 1
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Every label in this column sits in a cell with the same shape, so the inputs line up
            ' at a common left edge. The label cells use an absolute width of 190, except in rows
            ' 7 and 10, where later labels get their own widths. Cells use a bottom padding of 6,
            ' which of each 29-high row leaves the gap between consecutive rows.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.BusinessNameTextBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 190,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' Percent width 100 lets the input take the row width left after the fixed 190 label
            ' cell. The input therefore widens or narrows with the column, while the label does
            ' not.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.BusinessNameTextBox,
                                                                                    .WidthSizeType = SizeType.Percent,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            'Row 2
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Same label shape as row 1, so this combo box starts at the same left edge as the
            ' text box above it.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.BusinessActivityAreaIDComboBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 190,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' Fills the rest of the row like the row 1 text box. It is the index-1 row, so it
            ' appears directly under the row 1 field.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.BusinessActivityAreaIDComboBox,
                                                                                    .WidthSizeType = SizeType.Percent,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            'Row 3
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row index 2, third from the top. The labels keep the fixed 190 width so that all
            ' inputs stay aligned.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.BusinessActivityIDComboBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 190,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' Percent-sized like rows 1 and 2, so these first inputs all stretch to the same right
            ' edge.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.BusinessActivityIDComboBox,
                                                                                    .WidthSizeType = SizeType.Percent,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            'Row 4
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row index 3. Same label geometry as the rows above.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.OtherBusinessActivityNameTextBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 190,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' Free-text field sized like the inputs above it, ending at the same right edge.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.OtherBusinessActivityNameTextBox,
                                                                                    .WidthSizeType = SizeType.Percent,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            'Row 5
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row index 4 closes the run of five identical 29-high rows at the top of the column.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.TSJTypeIDComboBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 190,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' Last of the percent-width inputs in the uniform block. The address row that follows
            ' changes both height and cell count.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.TSJTypeIDComboBox,
                                                                                    .WidthSizeType = SizeType.Percent,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            'Row 6
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 145})

            ' Row index 5 is 145 high, which equals 5 x 29, so the address area is as tall as five
            ' ordinary rows. The label cell keeps the standard 190 width.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.FullAddressTextBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 190,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' In this row the text box's 100 percent shares the width with two fixed cells: the
            ' 190 label on its left and the 37 button on its right. The text box gets the width
            ' that remains once both fixed cells are placed.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.FullAddressTextBox,
                                                                                    .WidthSizeType = SizeType.Percent,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' Added last, so it sits at the right end of the address row. The 6 of left padding
            ' separates it from the text box, and the fixed 37 width keeps it the same size
            ' whatever the column width.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.Main_EditAddressButton,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 37,
                                                                                    .Padding = New Padding(6, 0, 0, 6)})

            'Row 7
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})


            ' Row index 6 packs two label/value groups into one line. This first label keeps the
            ' 190 width so its value lines up with the fields above.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.IncomeTextBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 190,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})


            ' The currency code cell is added before the amount, so it sits between the label and
            ' the income value. Both are fixed at 80 rather than stretching.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.CurrencyCodeTextBox,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 80,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' Fixed 80 wide, unlike the percent-width text boxes in rows 1-5. This keeps the
            ' second group in this row at a stable position.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.IncomeTextBox,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 80,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' The left padding of 15 separates this second label from the income value. Its 160
            ' width is narrower than the standard 190 label.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.PriorYearIncomeUSDTextBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 160,
                                                                                    .Padding = New Padding(15, 0, 0, 6)})

            ' Fixed 80 wide, matching the income box.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.PriorYearIncomeUSDTextBox,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 80,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' A cell with no control, used only to absorb width. Worked number: the fixed cells in
            ' this row total 190 + 80 + 80 + 160 + 80 = 590, and this 100 percent cell takes
            ' whatever the row has beyond that. Without it the fixed-width group would have no
            ' percent cell to take the slack.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})


            'Row 8
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row index 7 has just two cells: the label and an answer combo box.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.ExpenseYNAnswerIDComboBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 190,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' Fixed at 160 rather than percent, and this row has no filler cell. The combo box
            ' stays narrow instead of stretching to the column's right edge.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.ExpenseYNAnswerIDComboBox,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 160,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})


            'Row 9
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row index 8 returns to the label-plus-full-width pattern.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.StartDateDatePicker_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 190,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' The date picker is percent-sized, so it stretches like the text boxes in rows 1-5.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.StartDateDatePicker,
                                                                                    .WidthSizeType = SizeType.Percent,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})


            'Row 10
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row index 9 holds three label/value groups in one line, starting with the standard
            ' 190 label.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.UsedHomeYNAnswerIDComboBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 190,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})


            ' Fixed at 160 like the row 8 combo box, so the two answer boxes line up and match in
            ' width.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.UsedHomeYNAnswerIDComboBox,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 160,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' Left padding 15 separates this group from the combo box, as with the second label in
            ' row 7. It is 100 wide.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.HomeSqFtTextBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(15, 0, 0, 6)})
            ' One of two percent-width cells in this row. The fixed cells here total 190 + 160 +
            ' 100 + 120 = 570, and this box and the business box divide whatever width remains
            ' between them.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.HomeSqFtTextBox,
                                                                                    .WidthSizeType = SizeType.Percent,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' The third label in the row is 120 wide, with the same 15 left padding that separates
            ' groups.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.BusinessSqFtTextBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 120,
                                                                                    .Padding = New Padding(15, 0, 0, 6)})

            ' The second 100 percent cell in the row, and the last. It runs to the column's right
            ' edge.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.BusinessSqFtTextBox,
                                                                                    .WidthSizeType = SizeType.Percent,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            'Row 11.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 145})
            ' Row index 10 is 145 high, the same as the address row. These two tall rows together
            ' account for 290 of the 551 row total.
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.NotesTextBox_Label,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 190,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            ' A percent-width notes box that fills the width after the label and the full 145
            ' height of its row.
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.NotesTextBox,
                                                                                    .WidthSizeType = SizeType.Percent,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 0, 0, 6)})

            'Footer section that will contain buttons.
            'Add 2. Section.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})

            'Set section 2 - the only one column (so the panel will be full sized).
            sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

            'Set the section 2 - column 1 - first row of height 5.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})

            'The first row will contain separator control.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})

            'Set the section 2 - column 1 - second row of height 40.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})

            'Blank cell before the buttons.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)

            'Buttons.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.MainDeleteButton,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 10, 10, 0)})

            ' Cells in a row are placed left to right in the order they are added, so Cancel sits
            ' between Delete and Save. The right padding of 10 spaces it from Save.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.MainCancelButton,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 10, 10, 0)})

            ' Added last, so Save is the rightmost button. Its right padding is 0, unlike the
            ' other two buttons. The top padding of 10 inside the 40-high row applies to all three
            ' buttons.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                                    .Control = _cfg.Fields.MainSaveButton,
                                                                                    .WidthSizeType = SizeType.Absolute,
                                                                                    .Width = 100,
                                                                                    .Padding = New Padding(0, 10, 0, 0)})

            ' The panel stacks the 571-high editor section above the 55-high footer, a fixed
            ' height of 626. The footer's 55 is its 5 + 40 rows plus its bottom padding of 10.
            ' CreateScreen places this panel in its content cell with 5 of horizontal padding.
            Return New Panel(sections)

        End Function

    End Class

End Namespace
