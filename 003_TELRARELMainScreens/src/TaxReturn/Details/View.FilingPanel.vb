' Builds the filing-details screen for the partial View class as a nested layout tree: a list of
' ViewSection objects, each holding ViewColumns, each column holding ViewRows, and each row
' holding ViewCells. A cell either wraps a control taken from _cfg.Fields or stays empty as a
' spacer. Section 0 fills the height and carries four side-by-side columns of label/field rows,
' and section 1, 35 pixels high, carries the Cancel and Save buttons. Every section, column and
' row is reached by a numeric index right after it is added, so those literals must follow the
' order of the Add calls. The finished tree goes into a Panel with a fixed scroll minimum.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace TaxReturn.Details
    Partial Public Class View

#Region "Get Section Panels"

        ''' <summary>
        ''' Returns a new Panel on each call, but the field controls it places are the same
        ''' instances held by _cfg.Fields, so _cfg and its Fields must already be set up before this
        ''' runs; a Nothing there raises a NullReferenceException at the first cell that reads it.
        ''' Only the separators and the layout objects are created fresh here.
        ''' </summary>
        Private Function GetFilingPanel() As Panel

            ' Collects the two sections in top-to-bottom order; the Panel at the end is built from
            ' this list, so the order of the .Add calls decides the vertical order on screen.
            Dim viewSections As New List(Of ViewSection)
            With viewSections

                ' Section 0 is sized at 100 percent of the height, so it takes all the vertical
                ' space the fixed 35-pixel section 1 below leaves over.
                .Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})

                ' Four separate With .Item(0) blocks follow, each adding one column to this same
                ' section; the ViewColumns index used inside each block (0, 1, 2, 3) only matches
                ' because the blocks run in this order.
                With .Item(0)
                    ' Column 0 has a fixed width of 450 pixels with 10 pixels of padding on every
                    ' side, so window resizing never stretches this column; any spare width goes
                    ' to the last, percent-sized column instead.
                    .AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = New Padding(10, 10, 10, 10)})
                    With .ViewColumns(0)
                        ' Every AddViewRow is followed by cells written through ViewRows(n), where
                        ' n is the position the row takes in the column's row list. Inserting a
                        ' row in the middle means renumbering every later ViewRows index, or the
                        ' cells land in the wrong row, or past the end of the list, where the
                        ' lookup fails.
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        ' The label cell uses a fixed 130-pixel width, and the input cell beside
                        ' it uses Percent 100, so the input takes the rest of the row. The 6-pixel
                        ' bottom padding, repeated on nearly every cell, keeps a gap between
                        ' 29-pixel rows.
                        .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProjectTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProjectTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsStreamlineProcessCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsStreamlineProcessCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        ' Rows 0 to 3 follow the same two-cell pattern: a 130-pixel label and a
                        ' field stretched over the remaining width.
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IRSConsent2_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IRSConsent2_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProjectComplexityNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProjectComplexityNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        ' A separator gets its own row and spans the full width. A new Separator
                        ' is created here rather than shared, because a WinForms control can have
                        ' only one parent, and each separator row needs its own instance.
                        .ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator(), .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        ' Rows 5 to 14 each pair a yes/no combo box with a quantity text box,
                        ' giving four cells: label, combo box, quantity label and quantity box.
                        .ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FBARYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FBARYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        ' The quantity label is a fixed 50 pixels with 15 pixels of left padding,
                        ' which sets it apart from the combo box before it. For example, in the
                        ' 450-pixel column, the 130 and 50 fixed cells leave the rest to the combo
                        ' box and the quantity box.
                        .ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FBARQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(15, 0, 0, 6)})
                        ' The combo box and the quantity box both use Percent 100, so they get
                        ' equal weight and split the width left after the two fixed label cells.
                        .ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FBARQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8938YNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8938YNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8938QtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(15, 0, 0, 6)})
                        .ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8938QtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form5471YNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form5471YNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form5471QtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(15, 0, 0, 6)})
                        .ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form5471QtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8621YNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8621YNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8621QtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(15, 0, 0, 6)})
                        .ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8621QtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form3520YNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form3520YNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form3520QtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(15, 0, 0, 6)})
                        .ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form3520QtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8865YNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8865YNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8865QtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(15, 0, 0, 6)})
                        .ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8865QtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8858YNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8858YNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8858QtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(15, 0, 0, 6)})
                        .ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8858QtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CapitalGainYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CapitalGainYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CapitalGainQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(15, 0, 0, 6)})
                        .ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CapitalGainQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.RentalPropertyYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.RentalPropertyYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.RentalPropertyQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(15, 0, 0, 6)})
                        .ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.RentalPropertyQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SelfEmploymentYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SelfEmploymentYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SelfEmploymentQtyTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(15, 0, 0, 6)})
                        .ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SelfEmploymentQtyTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        ' This is the only percent-height row in column 0, so the notes box in it
                        ' takes whatever height is left after the fifteen 29-pixel rows above (435
                        ' pixels in all). Adding another percent row here would split that
                        ' leftover height.
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
                        ' The label keeps the same 130-pixel width as the rows above, so the notes
                        ' field starts at the same left edge as every other field in the column.
                        .ViewRows(15).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OtherParticularsNotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(15).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OtherParticularsNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                    End With
                End With

                With .Item(0)
                    ' Column 1 is the widest fixed column at 800 pixels. Its rows mostly use a
                    ' wider 175-pixel label, so the fields here line up with each other but not
                    ' with those in column 0.
                    .AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 800, .Padding = New Padding(10, 10, 10, 10)})
                    With .ViewColumns(1)
                        ' Row heights in this column add up to 754 pixels: ten 29-pixel rows, two
                        ' 145-pixel rows and two 87-pixel rows. That figure matters when adjusting
                        ' the panel's fixed scroll height at the end.
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        ' Rows 0, 3, 4, 6, 7 and 11 share a four-cell layout: label, a read-out
                        ' text box, a 10-pixel empty gap cell, then a combo box.
                        .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CalcFilingStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CalcFilingStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        ' A cell with no Control only reserves width. At 10 pixels it keeps the
                        ' read-out box and the combo box from touching.
                        .ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10})
                        ' The combo box and the read-out box before it both use Percent 100, so
                        ' they split evenly what is left after the 175-pixel label and the
                        ' 10-pixel gap.
                        .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FilingStatusIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        ' This row is five times the standard 29 pixels (145), so the multi-line
                        ' notes field gets room without a percent row; the height stays fixed
                        ' whatever the window size.
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 145})
                        .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FilingNotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FilingNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator(), .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CalcForeignTaxStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CalcForeignTaxStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(3).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10})
                        .ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ForeignTaxStatusIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CalcSpouseForeignTaxStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CalcSpouseForeignTaxStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(4).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10})
                        .ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SpouseForeignTaxStatusIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        ' An 87-pixel row, three standard row heights, gives the foreign tax notes
                        ' a medium-height box.
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 87})
                        .ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ForeignTaxNotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ForeignTaxNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CalcResidenceStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CalcResidenceStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(6).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10})
                        .ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ResidenceStatusIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CalcSpouseResidenceStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CalcSpouseResidenceStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(7).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10})
                        .ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SpouseResidenceStatusIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 87})
                        .ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ResidenceNotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ResidenceNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        ' Unlike the other rows in this column, this row uses fixed widths for
                        ' three of its four cells, so it does not follow the read-out/gap/combo
                        ' pattern.
                        .ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FTCPaymentTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                        ' The payment-type combo box is fixed at 315 pixels instead of stretching.
                        ' Together with the 175 label and the 140 checkbox label, 630 of the
                        ' column's 800 pixels are fixed, and the checkbox cell takes the
                        ' remainder.
                        .ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FTCPaymentTypeIDComboBox, .WidthSizeType = SizeType.Absolute, .Width = 315, .Padding = New Padding(0, 0, 0, 6)})
                        ' The 15-pixel left padding separates the checkbox label from the combo
                        ' box, as the quantity labels do in column 0.
                        .ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsTreatyResourcingCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 140, .Padding = New Padding(15, 0, 0, 6)})
                        .ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsTreatyResourcingCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator(), .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CalcChildTaxCreditStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CalcChildTaxCreditStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(11).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10})
                        .ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ChildTaxCreditStatusIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        ' The child tax credit notes get the same 145-pixel height as the filing
                        ' notes in row 1.
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 145})
                        .ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ChildTaxCreditNotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ChildTaxCreditNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        ' Row 13 holds only an empty full-width cell, which adds 29 pixels of
                        ' blank space at the foot of the column without any control.
                        .ViewRows(13).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
                    End With
                End With

                With .Item(0)
                    ' Column 2 is another fixed 450-pixel column. Its label cells are 180 pixels
                    ' wide for the upper rows and 250 for the lower yes/no rows, so those two
                    ' groups do not share a left edge for their fields.
                    .AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = New Padding(10, 10, 10, 10)})
                    With .ViewColumns(2)
                        ' Rows 0 to 5 are two-cell rows: a 180-pixel label and one field stretched
                        ' over the rest.
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CompositeMaritalStatusTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CompositeMaritalStatusTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NationalityFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NationalityFullNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GreenCard_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GreenCard_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SpouseAmericanOrGreenCard_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SpouseAmericanOrGreenCard_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.InclSpouse_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.InclSpouse_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        ' This separator is a fresh instance for the same single-parent reason as
                        ' the others. It divides the single-value rows above from the paired
                        ' taxpayer/spouse rows below.
                        .ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator(), .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        ' An empty 180-pixel cell stands where a label would be, so the two
                        ' headings in this row sit exactly over the two value columns of rows 8 to
                        ' 14.
                        .ViewRows(7).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 180})
                        ' The taxpayer heading and the spouse heading both use Percent 100 with a
                        ' 5-pixel gap cell between them, matching the widths in the rows below so
                        ' each heading lines up with its values.
                        .ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TaxPayer_Label, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        ' The 5-pixel gap must stay equal to the gap cells in rows 8 to 14; if
                        ' they differ, the spouse heading drifts off its column.
                        .ViewRows(7).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 5})
                        .ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Spouse_Label, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        ' Rows 8 to 14 each hold one label, then a taxpayer value and a spouse
                        ' value that split the remaining width equally around a 5-pixel gap. The
                        ' spouse value has no label of its own and relies on the heading row
                        ' above.
                        .ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.USDepartureDate1TextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.USDepartureDate1TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(8).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 5})
                        .ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SpouseUSDepartureDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.USR_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.USR_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(9).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 5})
                        .ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SUSR_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NationalityIsBFRApproved_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NationalityIsBFRApproved_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(10).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 5})
                        .ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SpouseNationalityIsBFRApproved_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BFR_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BFR_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(11).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 5})
                        .ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SBFR_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NonUSDaysFullTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NonUSDaysFullTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(12).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 5})
                        .ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SpouseNonUSDaysFullTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FEIEYear1TextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FEIEYear1TextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(13).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 5})
                        .ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SpouseFEIEYearTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NonUSUSDTaxAmtTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NonUSUSDTaxAmtTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(14).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 5})
                        .ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SpouseNonUSUSDTaxAmtTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        ' Rows 15, 16 and 17 each hold only an empty full-width cell, reserving 87
                        ' pixels of blank space before the next separator.
                        .ViewRows(15).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(16).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(17).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        ' Another separator, again a new instance, closes off the paired rows and
                        ' the blank space above it.
                        .ViewRows(18).ViewCells.Add(New ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator(), .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        ' From here to row 24, labels widen to 250 pixels, leaving less width for
                        ' each yes/no field in the 450-pixel column than the 180-pixel rows above
                        ' have.
                        .ViewRows(19).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(19).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(20).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NonUSEmployment_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(20).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NonUSEmployment_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(21).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.USEmployment_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(21).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.USEmployment_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(22).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.USRetirement_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(22).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.USRetirement_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(23).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NonUSSelfEmployment_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(23).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NonUSSelfEmployment_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                        .ViewRows(24).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.USSelfEmployment_YNAnswerNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(0, 0, 0, 6)})
                        .ViewRows(24).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.USSelfEmployment_YNAnswerNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                    End With
                End With

                With .Item(0)
                    ' The last column uses Percent 100 for its width, so it takes whatever
                    ' horizontal space the three fixed columns (450 + 800 + 450 = 1700 pixels)
                    ' leave. This keeps the fixed columns at their set widths on wide windows.
                    .AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
                    With .ViewColumns(3)
                        ' A single percent-height row fills the column's full height.
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
                        ' An empty cell with no control, so this column shows nothing and only
                        ' absorbs spare width.
                        .ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
                        '' End Invisible FreeSpace
                    End With
                End With

                'Insert Horizontal Spacer
                .Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})

                'Controls here doesn't relate to the above layout, therefore we are able
                'to do shortcuts in build the layout of the following controls
                With .Item(1)
                    ' This column is created without setting any size, unlike the four above, so
                    ' its width comes from whatever ViewColumn uses by default.
                    .AddViewColumn(New ViewColumn())
                    With .ViewColumns(0)
                        ' The 30-pixel row fits inside the 35-pixel section.
                        .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
                        'reserved for holding Cancel/Save
                        .ViewRows(0).ViewCells.Add(New ViewCell()) 'expander cell
                        ' Each button is a fixed 100 pixels wide with 10 pixels of right padding.
                        ' Because the expander cell before them has no fixed size, the two buttons
                        ' end up grouped after it rather than at the start of the row.
                        .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FilingCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
                        ' Save follows Cancel in cell order, so it appears to the right of Cancel.
                        .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FilingSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
                    End With
                End With

            End With

            ' The Panel is built from the finished section list, so every Add above must be
            ' complete before this point.
            Dim ret As New Panel(viewSections)
            With ret
                ' With AutoScroll on, scroll bars appear once the visible area is smaller than
                ' this size. The width is 4 pixels more than the 1700 pixels of the three fixed
                ' columns, and the height must be raised by hand if rows are added, since nothing
                ' here computes it from the rows.
                .AutoScrollMinSize = New Size(1704, 759) 'layout height required here
                ' Scrolling is switched on after the minimum size is set; the two settings
                ' together make the fixed-width columns reachable on a narrow window instead of
                ' being clipped.
                .AutoScroll = True
            End With

            ' The caller receives the panel with all field controls already placed in it, and
            ' nothing here attaches it to a parent, so that step is left to the caller.
            Return ret
        End Function

#End Region

    End Class
End Namespace
