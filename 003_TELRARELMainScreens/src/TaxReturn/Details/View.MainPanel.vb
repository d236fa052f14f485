' Builds the main panel of the tax return detail view as a nested grid of sections, columns, rows
' and cells, and hands that grid to a layout panel. The upper section fills the height and holds
' four side-by-side columns: a 475-pixel list of labelled fields, a 600-pixel notes column, a
' 600-pixel column of notes and export fields, and a percent-sized filler. The lower section is a
' 35-pixel strip holding the cancel and save buttons. Every control comes from _cfg.Fields except
' the two separators, which are created here. Rows are reached by index right after they are
' added, so each index must match the number of rows added before it in that column.
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Commands
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Sections
Imports RalnoRo.WinForms.Forms.Detail.CommandSets
Imports RalnoRo.WinForms.Controls.Separators
Namespace TaxReturn.Details
    Partial Public Class View

#Region "Form setup"
        ''' <summary>
        ''' Creates a fresh set of layout objects on each call but places the existing controls held
        ''' by _cfg.Fields into them, then returns a scrollable panel built from the finished
        ''' section list.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            ' Sections are stacked in list order, so the fields area at index 0 sits above the
            ' button strip at index 1.
            Dim sections As New List(Of ViewSection)
            ' Its height is Percent 100, so this section takes whatever height the 35-pixel button
            ' strip below does not use. With the 759-pixel minimum set at the end, that leaves at
            ' least 724 pixels for the field columns.
            sections.Add(New ViewSection With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            ' The first column keeps a fixed 475-pixel width. A 10-pixel padding on every side
            ' leaves about 455 pixels for its cells.
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 475, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
            ' Every row in this column is a fixed 29 pixels high. The ViewRows(n) calls that
            ' follow depend on n matching the row just added, so inserting a row in the middle
            ' means renumbering every later index in this column.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Labels in this column all get an absolute 160-pixel cell so the value boxes line up
            ' one under another. The 6-pixel bottom padding leaves about 23 of the row's 29 pixels
            ' for the control itself.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientFullNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            ' The Percent 100 width gives the text box whatever the fixed cells leave. Here 455
            ' minus the 160-pixel label and the 37-pixel button leaves about 258 pixels, less the
            ' button's 6-pixel left gap.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientFullNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            ' The button cell is added after the text box, so it sits at the right end of the row.
            ' Its 6-pixel left padding keeps it off the text box.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditClientButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 37, .Padding = New System.Windows.Forms.Padding(6, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' From this row on, each row holds just a label and a value box, so the value box gets
            ' the full width after the label, about 295 pixels.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CountryNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CountryNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxYearTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxYearTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AdminUserDisplayNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AdminUserDisplayNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxContactUserDisplayNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxContactUserDisplayNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SignerUserDisplayNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SignerUserDisplayNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OfficeNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OfficeNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesPersonUserDisplayNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesPersonUserDisplayNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The separator is a new control created here rather than taken from _cfg.Fields, and
            ' it alone fills the whole row width. A second separator is created for row 14 because
            ' a WinForms control can have only one parent.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = New Separator(), .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Index 9 follows because the separator took index 8 as a row of its own.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxReturnStatusNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxReturnStatusNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConfirmedDateTimeTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConfirmedDateTimeTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' This row holds four cells: a label, a calculated status text box, an empty spacer
            ' and a combo box.
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CalcFFEligibilityReviewStatusNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CalcFFEligibilityReviewStatusNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            ' This cell has no control and only reserves a fixed 10-pixel gap. Removing it would
            ' make the text box and the combo box touch.
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 10})
            ' Both this combo box and the text box before it are weighted Percent 100, so they
            ' share the leftover width equally. That is 455 minus 160 minus 10, about 285 pixels,
            ' or about 142 each.
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FFEligibilityReviewStatusIDComboBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FrontLoaderUIDComboBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            ' With no calculated-status neighbour in this row, the combo box takes the whole width
            ' after the label. It is therefore wider than the combo boxes in rows 11 and 13.
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FrontLoaderUIDComboBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CalcFrontLoadReviewStatusNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CalcFrontLoadReviewStatusNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            ' This spacer plays the same role as the one in row 11, so the two status-and-combo
            ' rows line up.
            sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 10})
            sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.FrontLoadReviewStatusIDComboBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Same full-width separator pattern as row 8, with its own new instance.
            sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell With {.Control = New Separator(), .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxReturnTypeFullNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxReturnTypeFullNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(16).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedDateTimeTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            ' This is the last row of the first column, so the column needs 17 rows times 29
            ' pixels, or 493 pixels, plus its 20 pixels of vertical padding.
            sections(0).ViewColumns(0).ViewRows(16).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedDateTimeTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

            ' The second column has a fixed 600-pixel width and holds only the tax return notes
            ' label and box.
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxReturnNotesTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            ' Unlike the fixed rows elsewhere, this row is Percent 100, so the notes box stretches
            ' to all the height below the 29-pixel label row.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxReturnNotesTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})

            ' The third column is also a fixed 600 pixels, leaving about 580 pixels inside its
            ' padding.
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Labels in this column use 120-pixel cells instead of 160 to leave room for the
            ' paired fields in later rows.
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MissingInfoNotesTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            ' This Percent 100 row gives the missing-info notes box all height left over after the
            ' six fixed 29-pixel rows in this column, which total 174 pixels.
            sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            sections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MissingInfoNotesTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHExportStatusNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHExportStatusNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            ' This button is added last, so it sits at the right of the export status text box. It
            ' keeps a fixed 160-pixel width with a 6-pixel gap on its left.
            sections(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_MarkAsReadyToSendToCCHButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(6, 0, 0, 6)})
            sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' This row and the next two each hold two label-and-value pairs. The layout is
            ' absolute label, Percent text box, Percent label, absolute 154-pixel text box.
            sections(0).ViewColumns(2).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHReturnIDTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(2).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHReturnIDTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            ' This second label is Percent sized with a 15-pixel left padding, so it splits the
            ' leftover width equally with the first text box. Here 580 minus 120 minus 154 leaves
            ' about 306 pixels, or about 153 each.
            sections(0).ViewColumns(2).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHReturnVersionTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(15, 0, 0, 6)})
            ' The fixed 154-pixel width keeps the right-hand value boxes the same width in rows 3,
            ' 4 and 5, whatever the column's width.
            sections(0).ViewColumns(2).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHReturnVersionTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 154, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(2).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHOfficeNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(2).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHOfficeNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(2).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHBusinessUnitNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(15, 0, 0, 6)})
            sections(0).ViewColumns(2).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHBusinessUnitNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 154, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(2).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHReturnGroupNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(2).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHReturnGroupNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(2).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHConfigurationSetNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(15, 0, 0, 6)})
            sections(0).ViewColumns(2).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHConfigurationSetNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 154, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(2).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SentToCCHTextTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(2).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SentToCCHTextTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
            ' This button follows the same fixed 160-pixel, 6-pixel-gap pattern as the one in row
            ' 2, so both right-hand buttons line up.
            sections(0).ViewColumns(2).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_ResetCCHExportStatusButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New System.Windows.Forms.Padding(6, 0, 0, 6)})

            ' This fourth column is Percent 100 while the other three are absolute. So it takes
            ' any width beyond the 1675 pixels the fixed columns use, and they keep their sizes
            ' when the panel grows.
            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})

            sections(0).ViewColumns(3).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            ' The filler's only cell has no control, so the column shows as empty space.
            sections(0).ViewColumns(3).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})
            ' The button strip is a fixed 35 pixels high, so it stays the same size while the
            ' fields section above takes the rest of the height.
            sections.Add(New ViewSection With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 35})
            ' This column is created with the layout type's own default settings, unlike the
            ' explicitly sized columns above.
            sections(1).AddViewColumn(New ViewColumn)
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 30})
            ' This leading cell holds no control and sets no size. It is added before the buttons
            ' so they come after it in the row.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
            ' Both buttons get a fixed 100-pixel cell with a 10-pixel right padding. Cancel is
            ' added first and sits to the left of save.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)})
            ' The save button is added after cancel, so it is the rightmost cell. Its 10-pixel
            ' right padding keeps it off the panel edge.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)})

            ' The section list is complete at this point and is passed to the panel constructor in
            ' one piece.
            Dim p As New RalnoRo.WinForms.Layout.Panels.Panel(sections)
            ' The three fixed columns total 475 + 600 + 600 = 1675 pixels, so the 1704-pixel
            ' minimum width leaves 29 pixels for the filler column. The 759-pixel minimum height
            ' less the 35-pixel strip leaves 724 pixels for the fields section, enough for the
            ' first column's 513.
            p.AutoScrollMinSize = New System.Drawing.Size(1704, 759)
            ' With AutoScroll on, a client area smaller than the minimum size gets scrollbars
            ' instead of squeezing the absolute-sized columns and rows.
            p.AutoScroll = True
            Return p
        End Function
#End Region


    End Class

End Namespace
