' Builds a nested layout tree of sections, columns, rows and cells whose controls all come from
' the configuration's Fields object. CreateScreen assembles a fixed-height header section above a
' body section that holds three columns side by side: an expanded filter column, a collapsed
' filter column and a content column. GetFilterPanel and GetGridPanel build inner panels that
' CreateScreen places into cells of that tree. Initialise selects the tab that CreateScreen
' registers under the name "Grid", so both must keep using the same string.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Themes
Imports TELRAREL.Main.Screens.ExchangeRate.List.Fields
Namespace ExchangeRate.List
Public Class View
    ''' <summary>
    ''' Supplies every control placed in the layout, including the tab container, so the layout
    ''' cells hold the configuration's own control instances.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub
    ''' <summary>
    ''' Selects by the name "Grid", the same string CreateScreen passes to AddTabToTabDock; renaming
    ''' one without the other breaks the match.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub
    ''' <summary>
    ''' Header rows total 32 + 32 + 29 = 93 pixels, and the column's top and bottom padding of 10
    ''' each bring that to 113, which fits inside the 118-pixel header section. The body section is
    ''' added with no size settings.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Dim sections As New List(Of ViewSection) From {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}
        }
        ' The header column is identified by HEADER_PANEL and uses the application and foreground
        ' colours from MAINFORMSV.
        sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' The title label takes the percentage width while the user info label keeps a fixed 300
        ' pixels on the right of the same row.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Both import buttons have fixed widths of 240 and 281 with 10 pixels of right padding
        ' each. The cell after them has no control and keeps its default size settings.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EditExcelImport_ExchangeRateButton, .WidthSizeType = SizeType.Absolute, .Width = 240, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ViewExchangeRateImportButton, .WidthSizeType = SizeType.Absolute, .Width = 281, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
        sections.Add(New ViewSection())
        ' The expanded filter column is fixed at 215 pixels wide and carries the
        ' EXPANDED_FILTER_PANEL Id.
        sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
        ' The first row pairs the filter heading label with a 30-pixel collapse button.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
            New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
        }})
        ' The row that holds the filter panel is the only row in this column with no height
        ' settings, and it carries the FILTER_PANEL Id.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = GetFilterPanel()}
        }})
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}
        }})
        ' A 10-pixel empty cell separates the Clear and Filter buttons.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
            New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10},
            New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}
        }})
        ' This column starts at width 0, so when the screen is created only the expanded filter
        ' column has any width. The Ids are what tell the expanded and collapsed columns apart.
        sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
        sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
            New ViewCell()
        }})
        ' The collapsed label sits in a 36-pixel-wide cell inside a 100-pixel-high row.
        sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
        }})
        ' The content column has only its CONTENT_PANEL Id and no size settings.
        sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' Registers the grid panel as the "Grid" tab before the TabDock is placed in the content
        ' column. That is the tab Initialise later selects.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
        sections(1).ViewColumns(2).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
        }})
        ' The outer panel takes the SCREEN_PANEL Id, and its second constructor argument is passed
        ' as Nothing.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function
    ''' <summary>
    ''' A single column fills 100 percent of the first section and holds the grid, with 6 pixels of
    ''' bottom padding. A 35-pixel footer section follows it with one 30-pixel row.
    ''' </summary>
    Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New List(Of ViewSection) From {
            New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }
        sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        sections(1).AddViewColumn(New ViewColumn())
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        ' In the footer, this control-less cell comes before the Cancel and Save buttons. Each
        ' button is fixed at 100 pixels with 10 pixels of right padding.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        ' AutoScroll is turned on with a minimum scroll size of 1489 by 240.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing) With {.AutoScrollMinSize = New Size(1489, 240), .AutoScroll = True}
    End Function
    ''' <summary>
    ''' Stacks four filter groups, each made of a 23-pixel label row, a 29-pixel input row and a
    ''' 12-pixel spacer row, so each group is 64 pixels. The four groups come to 256 pixels, plus
    ''' the section's 20-pixel top padding.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New List(Of ViewSection) From {
            New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)}
        }
        sections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.CurrencyIDFilterComboBox_Label}
        }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.CurrencyIDFilterComboBox}
        }})
        ' Rows like this one have a height but no cells; they act only as 12-pixel gaps between
        ' groups.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.CalendarYearFilterComboBox_Label}
        }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.CalendarYearFilterComboBox}
        }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.FilterExchangeRateSourceIDFilterComboBox_Label}
        }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.FilterExchangeRateSourceIDFilterComboBox}
        }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.LastUpdatedDateFromFilterDatePicker_Label}
        }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
            New ViewCell() With {.Control = _cfg.Fields.LastUpdatedDateFromFilterDatePicker}
        }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        ' A last row with no settings is added after the final spacer.
        sections(0).ViewColumns(0).AddRow()
        ' The Panel is constructed with 261 as its second argument and Nothing as its third.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, 261, Nothing)
    End Function
End Class
End Namespace
