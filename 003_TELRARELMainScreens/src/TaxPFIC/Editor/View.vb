' Builds the layout of an editor screen as a tree of sections, columns, rows and cells, and places
' the controls exposed by the configuration's Fields into that tree. CreateScreen is the entry
' point: it builds a fixed-height header with a title and subtitle, then a content section whose
' single cell holds the panel built by GetMainPanel. GetMainPanel lays the form out as two
' 600-wide columns of label/control rows, followed by a button strip with a separator. Every row
' is addressed by its position in its column, so each ViewRows index must equal the number of rows
' added to that column before it.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Controls.Separators

Namespace TaxPFIC.Editor

    ''' <summary>
    ''' Holds no state except the configuration, so each CreateScreen call builds new layout objects
    ''' around the same control instances taken from the configuration's Fields.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Source of every control placed on the screen except the separator; it is read only
        ''' through its Fields member.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The configuration is stored without a null check, so a null argument only surfaces as a
        ''' NullReferenceException when CreateScreen first reads _cfg.Fields.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns the outer screen with two sections in order: header first, then content.
        ''' GetMainPanel runs while the content section is being built, so any problem inside the
        ''' form layout appears during this call.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim sections As New List(Of ViewSection)

            '---------------------------------------------------------------------
            'HEADER PANEL
            '---------------------------------------------------------------------
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})

            ' The header column carries the application colour pair from MAINFORMSV and 10 pixels
            ' of padding on every side. Its two 32-high rows total 64, which plus 10 top and 10
            ' bottom padding gives 84 and fits inside the 88-high section if padding is counted
            ' within that height.
            sections(0).AddViewColumn(New ViewColumn() With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

            ' The header rows are added one at a time, and the ViewRows(0) and ViewRows(1) lookups
            ' below depend on that order; swapping the two AddViewRow calls without swapping the
            ' indices would put the subtitle above the title.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            '---------------------------------------------------------------------
            'CONTENT PANEL
            '---------------------------------------------------------------------
            sections.Add(New ViewSection())

            ' The content section is created with no height settings, so its size comes from
            ' ViewSection's defaults rather than a fixed value like the header's 88.
            sections(1).AddViewColumn(New ViewColumn() With {.Id = CONTENT_PANEL})
            ' Unlike the other rows, this one is built with its ViewCells list supplied in the
            ' initializer instead of through AddViewRow followed by ViewCells.Add, so ViewRows(0)
            ' is never looked up here. The single cell holds the whole form panel with 5 pixels of
            ' padding on the left and right only.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)
                                    }
                                   }
                                        })

            ' The finished screen is tagged with SCREEN_PANEL, alongside the HEADER_PANEL and
            ' CONTENT_PANEL ids set on the two columns, so other code can find each part by id.
            Return New LayoutPanel(sections) With {.Id = SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the form body: section 0 holds two side-by-side columns of label/control pairs,
        ''' and section 1 holds a separator line and the Delete, Cancel and Save buttons. Rows are
        ''' appended in order and then fetched back by index, so inserting a field means adding its
        ''' row at the right place and renumbering every later ViewRows index in that column. A
        ''' skipped number attaches cells to the wrong row, and an index past the end fails.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim sections As New List(Of ViewSection)

            '---------------------------------------------------------------------
            'MAIN ROW - SECTION 0
            '---------------------------------------------------------------------
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 596})
            ' Each column is a fixed 600 pixels wide with 10 pixels of padding on every side. That
            ' leaves 580 inside, so a 170-wide label leaves about 410 for the percent-sized
            ' control beside it, assuming the padding is taken off before the cells are sized.
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10)})

            ' Every ordinary field row follows the same pattern. An absolute-width label cell
            ' comes first, then the control at 100 percent so it takes the remaining width, and
            ' both use Padding(0, 0, 0, 6): 6 pixels at the bottom only. A 29-high row therefore
            ' leaves 23 pixels of height for the control.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PFICNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PFICNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TSJTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TSJTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8621FiledYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Form8621FiledYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AccountRefTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AccountRefTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' This row is 110 high rather than 29 so the address text box has room for several
            ' lines. It is the only row in the column with three cells.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 110})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FullAddressTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FullAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The edit-address button is a fixed 37 wide with 6 pixels of left padding to separate
            ' it from the text box. The percent-sized text box therefore shares the row with two
            ' absolute cells: about 580 - 170 - 37 = 373 pixels in this column, under the same
            ' padding assumption as above.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Main_EditAddressButton, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CountryIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CountryIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrencyIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrencyIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The description row is 60 high, roughly two standard rows, to give the description
            ' text box extra height.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 60})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PFICDescTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PFICDescTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Rows 8 to 15 return to the standard 29-pixel height. Keep each label and its control
            ' on the same ViewRows index so they stay side by side.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FirstYearAcquiredYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FirstYearAcquiredYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StartDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StartDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EndDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EndDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FirstYearTradedYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FirstYearTradedYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FirstYearFilingYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FirstYearFilingYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QEFYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QEFYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QEFForeignPartnershipYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.QEFForeignPartnershipYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MarkToMarketYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            ' This is the last row of the first column, and the section height of 596 is sized to
            ' fit it exactly. Four 29-high rows give 116, the address row adds 110, two more
            ' 29-high rows add 58, the description adds 60, and eight final 29-high rows add 232.
            ' That totals 576, plus 10 top and 10 bottom padding for 596. A taller or extra row
            ' here needs the section height raised to match.
            sections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MarkToMarketYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            '---------------------------------------------------------------------
            'MAIN ROW - SECTION 1
            '---------------------------------------------------------------------
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10)})

            ' The second column restarts row numbering at 0 because ViewRows is per column. Its
            ' labels use 190 instead of 170 pixels, which leaves about 600 - 20 - 190 = 390 for
            ' each control.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StartOfYearNoOfUnitsTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StartOfYearNoOfUnitsTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AcquiredDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AcquiredDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StartOfYearValueTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            ' Text boxes, combo boxes and date pickers all receive the same cell settings. The
            ' layout never looks at the control's type, so swapping a field's control in the
            ' configuration needs no change here.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StartOfYearValueTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SoldYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SoldYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SaleInCapitalGainYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SaleInCapitalGainYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AdditionalYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AdditionalYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AdditionalNoOfUnitsTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AdditionalNoOfUnitsTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AdditionDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AdditionDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AdditionalValueTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AdditionalValueTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EndOfYearValueTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EndOfYearValueTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.UnreversedIinclusionYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            ' Rows keep the field names exactly as the configuration's Fields exposes them;
            ' renaming a member there requires the same rename in both the label and control
            ' references of its row.
            sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.UnreversedIinclusionYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DistributionAmtTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DistributionAmtTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DistributionDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DistributionDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PastDistributionYear1AmtTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PastDistributionYear1AmtTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PastDistributionYear2AmtTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(1).ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PastDistributionYear2AmtTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(15).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PastDistributionYear3AmtTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 190, .Padding = New Padding(0, 0, 0, 6)})
            ' This column has sixteen 29-high rows: 16 × 29 = 464, plus 20 of padding, gives 484.
            ' That is 112 pixels short of the 596-high section, so three more standard rows fit
            ' before the section height must change.
            sections(0).ViewColumns(1).ViewRows(15).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PastDistributionYear3AmtTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            '---------------------------------------------------------------------
            'BUTTONS ROW - SECTION 0
            '---------------------------------------------------------------------
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})

            ' Only the bottom is padded vertically, by 10. The 5-high separator row plus the
            ' 40-high button row plus that padding equals the 55-pixel section height, with 5
            ' pixels of padding on the left and right.
            sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' The separator is the only control this class creates itself. All other controls come
            ' from the configuration, and the separator carries no size settings, so it takes
            ' whatever the 5-high row and ViewCell defaults give it.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})

            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This cell has no control and no width settings. It occupies the first position in
            ' the button row, ahead of the three buttons, and its size comes from ViewCell's
            ' defaults.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())

            ' The three buttons are each a fixed 100 wide with 10 pixels of top padding. Delete
            ' and Cancel also get 10 on the right to keep a gap from the next button, and they
            ' appear in the order added: Delete, Cancel, Save.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            ' Save is the last cell, so it has no right padding, and its edge lines up with the
            ' column's own 5-pixel right padding.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' Returns the two-section panel that CreateScreen places into its content cell.
            ' Section 0 must be added before section 1, because both sections are reached by list
            ' index.
            Return New Panel(sections)
        End Function
    End Class

End Namespace
