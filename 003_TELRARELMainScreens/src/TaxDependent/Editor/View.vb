' Builds the layout for the tax dependent editor screen out of controls held by a Configuration
' object. CreateScreen assembles a LayoutPanel of two sections: a fixed header with title and
' subtitle labels, and a content section whose only cell holds the panel returned by GetMainPanel.
' GetMainPanel stacks fifteen label/control rows in a fixed-width column, then adds a separator
' and a row of Delete, Cancel and Save buttons. Apart from the separator, every control comes from
' _cfg.Fields, so those controls must exist before CreateScreen runs. Each row and cell is reached
' by index right after it is appended, so the Add calls must stay in order.
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports TELRAREL.Main.Screens.TaxDependent.Editor
Imports Telerik.WinControls
Imports Telerik.WinControls.Enumerations

Namespace TaxDependent.Editor
''' <summary>
''' Describes placement only: the class holds no state besides the configuration and does no event
''' wiring or data binding of its own.
''' </summary>
Public Class View
    ''' <summary>
    ''' Source of every field, label and button control placed in the layout; it is set once and
    ''' only read afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Keeps the configuration for later use; nothing is built until CreateScreen is called.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Returns the top-level screen panel, tagged SCREEN_PANEL, with the header section first and
    ''' the content section second.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        Dim sections As New List(Of ViewSection)
        ' The 88-pixel header holds two 32-pixel rows plus 10 pixels of top and bottom column
        ' padding, 84 pixels in all.
        sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        ' sections(0) resolves to the header only because it was the first section added; the
        ' column takes the application colours and the HEADER_PANEL id.
        sections(0).AddViewColumn(New ViewColumn() With {.ID = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' First header row; the title label spans the full width through a single 100-percent
        ' cell.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' ViewRows(1) below exists only because this second AddViewRow call has just appended it.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ' The content section gets no height size type here, so it uses whatever sizing
        ' ViewSection applies by default.
        sections.Add(New ViewSection)
        sections(1).AddViewColumn(New ViewColumn() With {.ID = CONTENT_PANEL})
        ' GetMainPanel is called on every CreateScreen call, so each screen gets a new Panel that
        ' wraps the same control objects from _cfg.Fields. The 5-pixel side padding insets it from
        ' the screen edges.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

        ' The id gives other code a way to look up this layout by the SCREEN_PANEL constant.
        Return New LayoutPanel(sections) With {.Id = SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the editor body, a 455-pixel field section above a 55-pixel button section, and
    ''' returns it as a Panel for CreateScreen to place.
    ''' </summary>
    Private Function GetMainPanel() As Panel
        Dim sections As New List(Of ViewSection)
        ' 455 pixels equals fifteen 29-pixel rows (435) plus the 10-pixel top and bottom column
        ' padding (20), so every field row fits exactly.
        sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 455})
        ' The column is fixed at 450 pixels. Each row pairs a 200-pixel label cell with a
        ' 100-percent cell, so the input control gets the width the label leaves.
        sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The 6-pixel bottom padding on every cell puts a gap between rows, leaving 23 of each 29
        ' pixels for the control itself.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FirstNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FirstNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' Every later row repeats this pattern with the next index, from 1 through 14; adding or
        ' removing a field means shifting those indexes and the 455 height.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MiddleNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MiddleNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LastNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LastNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The relationship combo box and the free-text "other relationship" box sit on adjacent
        ' rows. Any enabling of the text box based on the combo box lies outside this layout.
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TaxRelationshipIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TaxRelationshipIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OtherRelationshipTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OtherRelationshipTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BirthDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BirthDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.USCitizenYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.USCitizenYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GreenCardYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GreenCardYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The social security number row uses a composite text box control supplied by the
        ' configuration like the other fields.
        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CompositeSocialSecurityNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CompositeSocialSecurityNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ContributionYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ContributionYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FTEYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FTEYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HouseholdYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HouseholdYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Household days sits right after the household yes/no combo box, keeping related inputs
        ' together.
        sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HouseholdDaysTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HouseholdDaysTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StartDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StartDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The end date is the last field row, index 14, which makes fifteen rows in all.
        sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EndDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EndDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' 55 pixels covers the 5-pixel separator row, the 40-pixel button row and the column's
        ' 10-pixel bottom padding.
        sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        ' The separator is the only control this view creates itself; it draws a line between the
        ' fields and the buttons.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' This cell has no control and no set width. It sits ahead of the three buttons in the
        ' row.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
        ' Each button cell is a fixed 100 pixels wide, with 10 pixels of top padding below the
        ' separator and 10 on the right to space it from the next button.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        ' Save comes last in the order Delete, Cancel, Save and has no right padding, so it sits
        ' against the column's own 5-pixel right padding.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        ' This returns a plain Panel rather than a LayoutPanel, and it is used only as the control
        ' inside CreateScreen's content cell.
        Return New Panel(sections)
    End Function

End Class
End Namespace
