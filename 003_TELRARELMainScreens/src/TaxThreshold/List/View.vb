' Builds the layout for the tax threshold list screen out of nested sections, columns, rows and
' cells, placing controls taken from the shared Configuration's Fields. CreateScreen stacks a
' fixed-height header band above a content area that holds the tab dock. The grid panel built by
' GetGridPanel is registered as the "Grid" tab before the dock is placed. Initialise selects that
' tab by the same name, so CreateScreen must have added it first.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Views

Namespace TaxThreshold.List
Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)

        _cfg = config

    End Sub

    Public Sub Initialise()

        _cfg.Fields.Tabs.SelectTab("Grid")

    End Sub

    Public Function CreateScreen() As LayoutPanel

        ' The three header rows below add up to 93 pixels (32 + 32 + 29), which together with the
        ' column's 10-pixel top and bottom padding fits inside this section's 118.
        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}
        }

        viewSections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The title takes the percent-sized width, while the user info label beside it keeps a
        ' fixed 300 pixels.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' An empty cell keeps the 29-pixel third header row in place without a control.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        ' The second section has no size settings, so the content area uses the layout library's
        ' defaults.
        viewSections.Add(New ViewSection())
        viewSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' The grid panel is registered under the tab name "Grid", which Initialise later selects.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
           New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

        Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Puts the grid in a full-height percent section with 6 pixels of bottom padding, and places a
    ''' 35-pixel button bar with Cancel and Save below it.
    ''' </summary>
    Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }

        viewSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        viewSections(1).AddViewColumn(New ViewColumn())
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        ' An empty cell comes before the two fixed 100-pixel button cells, so Cancel and then Save
        ' follow it in the row.
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' With AutoScroll on, the panel shows scroll bars instead of shrinking its content once
        ' its client area drops below 1704 by 240 pixels.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections) With {.AutoScrollMinSize = New Size(1704, 240), .AutoScroll = True}

    End Function

End Class
End Namespace
