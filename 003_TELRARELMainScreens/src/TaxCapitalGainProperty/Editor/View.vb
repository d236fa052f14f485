' Builds the layout tree for an editor screen whose inputs cover a property's address, purchase
' and sale dates and prices, sale expenses, a set of yes/no answers and settlement and mortgage
' details. CreateScreen is the entry point: it makes a fixed-height header with a title and
' subtitle, then a content section whose single cell holds the panel built by GetMainPanel.
' GetMainPanel places the inputs in two side-by-side columns above a separator and a button bar.
' Each section, column and row is reached by its position right after being added, so the order of
' the Add calls fixes every index used afterwards. The cells receive the controls held by the
' configuration's Fields; this class creates only the separator, the empty cells and the panels.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.Winforms.Controls
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.Winforms.Layout
Imports RalnoRo.Winforms.Layout.Panels
Imports RalnoRo.Winforms.Layout.Views
Imports Telerik.WinControls
Imports Telerik.WinControls.UI


Namespace TaxCapitalGainProperty.Editor
    ''' <summary>
    ''' Turns the controls held by a Configuration into a nested section/column/row/cell layout. It
    ''' keeps no state besides the configuration, so each CreateScreen call builds a new layout
    ''' tree.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Source of every input, label and button control placed in the layout. Set once in the
        ''' constructor and only read afterwards.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


        ''' <summary>
        ''' Stores the configuration without checking it. A Nothing config, or one whose Fields is
        ''' Nothing, fails only later, when CreateScreen dereferences _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub


        ''' <summary>
        ''' Returns the whole screen as one LayoutPanel: section 0 is the header, section 1 is the
        ''' content. The content's panel is built here through GetMainPanel, so its controls must
        ''' already exist in _cfg.Fields before this is called.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim vs As New List(Of RalnoRo.Winforms.Layout.Views.ViewSection)

#Region "telrarel header"

            ' Header height is fixed at 88. Its two 32-high rows plus 10 top and 10 bottom padding
            ' come to 84, which fits inside it.
            vs.Add(New RalnoRo.Winforms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})

            ' The single header column takes its colours from MAINFORMSV and is tagged with the
            ' HEADER_PANEL id so the header region can be found by that id.
            vs(0).AddViewColumn(New RalnoRo.Winforms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            ' Rows are appended and then read back by index, so ViewRows(0) here is the title row
            ' and ViewRows(1) below is the subtitle row; adding a row in between shifts those
            ' indexes.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})


            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            vs(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})

            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

#End Region

            ' No height settings are given, so this content section keeps whatever sizing the
            ' ViewSection defaults to, unlike the fixed 88 header above it.
            vs.Add(New RalnoRo.Winforms.Layout.Views.ViewSection())

            vs(1).AddViewColumn(New RalnoRo.Winforms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' The content row holds just one cell, padded 5 on left and right, and the whole main
            ' panel is placed in that cell.
            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})


            ' The three panel ids used in this method (HEADER_PANEL, CONTENT_PANEL, SCREEN_PANEL)
            ' tag the header column, the content column and the outer panel.
            Return New LayoutPanel(vs) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function


        ''' <summary>
        ''' Builds the editor body as two sections. Section 0 holds two fixed-width columns of
        ''' label/input rows. Section 1 holds a separator and the button bar. Indexes such as
        ''' ViewRows(7) are valid only because each row is added directly before it is filled.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim vs As New List(Of ViewSection)

#Region "main input panel"

            ' The 455 height matches the left column exactly: rows of 116, six of 29 and 145 give
            ' 116 + 174 + 145 = 435, and its 10 + 10 vertical padding brings that to 455. Adding a
            ' row or making one taller needs this value raised as well, or the column no longer
            ' fits.
            vs.Add(New RalnoRo.Winforms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 455})

            ' Left column, 640 wide. Together with the 560 right column added later, section 0 is
            ' 1200 wide.
            vs(0).AddViewColumn(New RalnoRo.Winforms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 640, .Padding = New Padding(10, 10, 10, 10)})

            ' The address row is 116 high, not 29 like the rows below it, which gives the address
            ' box room for several lines.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 116})

            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PropertyFullAddressTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PropertyFullAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' Narrow 37-wide cell for the button beside the address box. Its 6 left padding
            ' separates it from the percent-width text box.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Main_EditPropertyAddressButton, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})

            vs(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TSJTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TSJTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            ' Row 2 puts three label/input pairs on one line. The fixed widths 190 + 90 + 120 + 20
            ' add to 420, against 620 inside the column's padding, and the two percent-width date
            ' pickers share what is left.
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PurchaseDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PurchaseDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The 15 left padding here and on the checkbox label separates each pair from the
            ' input before it.
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SaleDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 90, .Padding = New Padding(15, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SaleDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsOwned2YearsCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(15, 0, 0, 6)})
            ' A fixed 20 width is enough for a checkbox, so it does not grow with the column the
            ' way the percent-width inputs do.
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsOwned2YearsCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 20, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrencyIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrencyIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PurchasePriceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PurchasePriceTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SalePriceTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SalePriceTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SaleExpenseAmtTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SaleExpenseAmtTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The last left row is 145 high, which gives the sale-expense text box room for
            ' several lines, and it ends exactly at the section's 455 limit.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 145})

            vs(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SaleExpenseTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SaleExpenseTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

#End Region

#Region "checkbox panel"

            ' Right column, 560 wide, with labels 210 wide, not 190. Its ten 29-high rows plus
            ' padding use 310 of the section's 455, so rows can be added here without changing the
            ' section height.
            vs(0).AddViewColumn(New RalnoRo.Winforms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 560, .Padding = New Padding(10, 10, 10, 10)})

            vs(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PropertyImprovementYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PropertyImprovementYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EverRentedYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EverRentedYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The rental-days pair shares a row with the ever-rented answer. Both inputs are
            ' percent-width, so they split what remains after the fixed 210 and 125 labels.
            vs(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NoOfRentalDaysTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(15, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NoOfRentalDaysTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PrimaryResidenceYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PrimaryResidenceYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OtherSaleYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OtherSaleYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HomeExclusionYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HomeExclusionYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SettlementYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SettlementYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MortgageOriginationDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MortgageOriginationDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            ' This row's label sits next to the currency selector, not next to
            ' SettlementAmtTextBox. The amount box comes third, after the spacer.
            vs(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SettlementAmtTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SettlementCurrencyIDComboBox, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
            ' Empty cell with a fixed width of 6, used only as a gap between the 80-wide currency
            ' combo box and the amount box.
            vs(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 6})
            vs(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SettlementAmtTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SettlementDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SettlementDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

            vs(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MortgageLastNegotiatedDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 210, .Padding = New Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MortgageLastNegotiatedDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

#End Region


            ' Button section, 55 high: a 5 separator row plus a 40 button row is 45, and the
            ' column's 10 bottom padding makes 55.
            vs.Add(New RalnoRo.Winforms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})

            vs(1).AddViewColumn(New RalnoRo.Winforms.Layout.Views.ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

            vs(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})

            ' This cell has no size settings, so the separator takes the library's default cell
            ' sizing within the 5-high row.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator})

            vs(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})

            ' Empty first cell with no width settings placed ahead of the three fixed 100-wide
            ' buttons. It fills the row's free width and so keeps Delete, Cancel and Save at the
            ' right end.
            vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Padding is left, top, right, bottom: the 10 top offsets the button inside the 40
            ' row, and the 10 right leaves a gap before the next button.
            vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            ' Save is last and has no right padding, so its right edge meets the column's own 5
            ' right padding.
            vs(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' The returned panel is not given an id, unlike the screen's panel and columns, so
            ' only its enclosing content column carries CONTENT_PANEL.
            Return New Panel(vs)

        End Function

    End Class

End Namespace
