' Builds the editor screen as nested sections, columns, rows and cells, taking every control from
' the configuration's Fields. CreateScreen makes a fixed 88-high header with the title and
' subtitle labels, then a content section that hosts the panel built by GetMainPanel. GetMainPanel
' stacks the progress text box above a band holding a separator and the Close and Save buttons.
' Fields must already be built when CreateScreen runs, because each cell reads its control from
' _cfg.Fields at that moment.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Separators

Namespace ExcelImport_ExchangeRate.Editor
Public Class View

    Private ReadOnly _cfg As Configuration

    Sub New(config As Configuration)
        _cfg = config
    End Sub

    Function CreateScreen() As LayoutPanel

        'Create Sections
        Dim sections = New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}}

        'add the main section
        sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

        'Add the columns
        'Title
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' ViewRows(0) is the row just added. These index lookups depend on the order of the
        ' AddViewRow calls, so inserting a row earlier shifts every later index.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        'Subtitle
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The two 32-high rows plus the column's 10+10 vertical padding come to 84, which fits
        ' inside the section's 88.
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        'Content Section
        sections.Add(New ViewSection)

        'Add the content panel
        sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        'Add the main content panel
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

        Dim screen = New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        Return screen

    End Function

    Private Function GetMainPanel() As Panel

        ' 49 is the 29-high text box row plus the column's 10-pixel top and bottom padding.
        Dim sections = New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 49}}

        'Add the columns
        sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 320, .Padding = New Padding(10, 10, 10, 10)})

        'Add Progress TextBox
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ImportProgressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        'Add the content section
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        'Separator
        sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
        ' The section's 55 is this 5-high separator row, the 40-high button row and the column's
        ' 10-pixel bottom padding.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator})

        'Buttons
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' This cell has no control and comes first, ahead of the two 100-wide button cells, so
        ' Close and Save occupy the second and third positions.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
        ' The 10-pixel top padding leaves 30 of the 40-high row for the 29-high button. The right
        ' padding of 10 spaces Close from Save.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New Panel(sections)
    End Function
End Class
End Namespace
