' Builds the marital status editor screen as a tree of layout sections, columns, rows and cells,
' each cell holding a control taken from the Configuration passed in. CreateScreen makes a
' two-section screen: a fixed-height header with title and subtitle labels, and a content section
' whose only cell holds the panel that GetMainPanel returns. GetMainPanel stacks a clear-button
' row and twenty-six label and input rows in a fixed 600-wide column, then adds a footer section
' with a separator and Cancel and Save buttons. Each row and cell is reached by position right
' after it is added, so the order of the Add calls and the indices used must stay in step.
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels

Namespace TaxReturn_MaritalStatus.Editor

    ''' <summary>
    ''' Holds no state besides the configuration. Each call to CreateScreen builds new section,
    ''' column, row and cell objects, but the controls placed in them are the same instances read
    ''' from _cfg.Fields every time.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Source of every label, input and button control placed on the screen except the
        ''' separator. Only its Fields member is read, and only while CreateScreen runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the reference and checks nothing. A Nothing config is not caught here; it
        ''' fails only when CreateScreen first reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns the outer panel with Id SCREEN_PANEL. It calls GetMainPanel while building the
        ''' content row, so every editing control is laid out during this call and must already
        ''' exist in _cfg.Fields by then.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' Sections are addressed below by index, 0 for the header and 1 for the content. This
            ' is valid only because each is used right after it is added, in that order.
            Dim screenSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            ' An absolute height of 88 keeps the header the same height however the screen is
            ' sized. Its two rows of 32 take 64 of it.
            screenSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})

            ' The header column takes its back and fore colors from MAINFORMSV rather than from
            ' the configuration. Padding(10, 10, 10, 10) insets the labels by 10 on each side.
            screenSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' Each row is added before a cell is put into it. ViewRows(0) here and ViewRows(1)
            ' below depend on the order of these AddViewRow calls.
            screenSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' A single cell at 100 percent gives the title label the full width of the row; the
            ' subtitle row below repeats the same shape.
            screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            screenSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' No height is set for the content section, unlike the header's absolute 88.
            screenSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
            ' The Id CONTENT_PANEL names this column. No padding is set on it, so the only inset
            ' around the main panel is the cell padding in the next row.
            screenSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The row is created with its ViewCells list already filled, instead of adding to
            ' ViewCells afterward. The main panel gets 5 of padding at left and right and none at
            ' top and bottom.
            screenSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            ' The second constructor argument is passed as Nothing. The two sections built above
            ' form the whole screen.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(screenSections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Builds the editor body. Section 0 holds the field rows and section 1 holds the footer
        ''' with the buttons. It is called only from CreateScreen, once for each screen built.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            ' 803 is exactly the height the field column needs. There are 27 rows of 29, which
            ' come to 783, and the column's 10 top and 10 bottom padding bring that to 803. Adding
            ' or removing a row means changing this value by 29, or the rows and the section
            ' height stop matching.
            viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 803})

            ' The column is a fixed 600 wide. With 10 of padding on each side, 580 is left for
            ' each row's cells.
            viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            ' Row 0 holds only the clear button, placed after an empty cell.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' This empty cell has no control. It is the only percent-sized cell in the row and
            ' sits left of the 195-wide button, so of the 580 available width, 385 remains for it.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})
            ' Padding(6, 0, 0, 6) gives 6 on the left and 6 at the bottom. That matches the 6
            ' bottom gap used by the field rows.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_ClearProformaSpouseInfoButton, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(6, 0, 0, 6)})
            ' From row 1 on, each row pairs a label in a fixed 185-wide cell with its input in a
            ' 100 percent cell. The input gets 580 minus 185, or 395 of width, and the labels line
            ' up in one column.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Bottom padding of 6 on both cells leaves 23 of the 29-high row for the controls and
            ' keeps a gap between rows.
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MaritalStatusIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MaritalStatusIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MaritalStatusTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MaritalStatusTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The index must equal the number of AddViewRow calls before it. This is the fourth
            ' row added, so it is ViewRows(3). Inserting a row above it means renumbering every
            ' later ViewRows index.
            viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseFirstNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseFirstNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseMiddleNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseMiddleNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLastNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLastNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Combo boxes use the same two-cell layout as text boxes; from row to row, only the
            ' label and control pair changes.
            viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseAmericanOrGreenCardYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseAmericanOrGreenCardYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseNationalityTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseNationalityTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseNationalityCountry1IDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseNationalityCountry1IDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseNationalityCountry2IDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseNationalityCountry2IDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseNationalityCountry3IDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseNationalityCountry3IDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseGreenCardYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseGreenCardYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CompositeSpouseSocialSecurityNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CompositeSpouseSocialSecurityNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InclSpouseYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InclSpouseYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLivedWithIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLivedWithIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Date pickers go into the same 185 and percent layout as text boxes and combo boxes.
            ' The row shape does not vary by control type.
            viewSections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLivedWithStartDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(15).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLivedWithStartDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(16).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLivedWithEndDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(16).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLivedWithEndDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(17).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLivedUSYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(17).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLivedUSYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(18).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLivedUSStartDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(18).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLivedUSStartDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(19).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLivedUSEndDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(19).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseLivedUSEndDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(20).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseVisaTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(20).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseVisaTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(21).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseVisaTypeTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(21).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseVisaTypeTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(22).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseBirthDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(22).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseBirthDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(23).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseOccupationTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(23).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseOccupationTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(24).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseEmailAddressTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(24).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseEmailAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(25).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseDeductionIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(25).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseDeductionIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' This is the last field row, index 26, which makes 27 rows in all. The 803 section
            ' height counts all of them.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(26).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseForeignIncomeYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(26).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SpouseForeignIncomeYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' A footer height of 55 matches its contents. A row of 5 and a row of 40 make 45, and
            ' the column's 10 of bottom padding makes 55.
            viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            ' Padding(5, 0, 5, 10) insets 5 at left and right and 10 at the bottom. No width is
            ' set for this column, unlike the 600-wide field column above.
            viewSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' A new Separator is created on each call, unlike the other controls, which come from
            ' the configuration.
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New Separator})
            viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell with no control and no size comes first, so the two buttons follow it
            ' in the row.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
            ' Cancel is added before Save, so it comes first in the row. Its right padding of 10
            ' keeps a gap between the two buttons, and both have 10 at the top, which leaves 30 of
            ' the 40-high row.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' Both trailing arguments are Nothing. The two sections are the whole content of the
            ' panel returned to CreateScreen.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections, Nothing, Nothing)

        End Function

    End Class

End Namespace
