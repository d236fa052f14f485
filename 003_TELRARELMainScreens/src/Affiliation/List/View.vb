Imports RalnoRo.WinForms.Layout.Views

Namespace Affiliation.List

  ''' <summary>
  ''' Builds the list screen: a header, and a tab dock holding the grid panel. Every control
  ''' comes from Configuration.Fields; this class only positions them.
  ''' </summary>
  Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' The "Grid" tab is only added in CreateScreen, so this runs after it.
    ''' </summary>
    Public Sub Initialise()
      _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

      Dim sections As New List(Of ViewSection) From {
          New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
      }
      ' The header holds the title and subtitle rows (32 each) plus 10 padding above and below.
      sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      sections.Add(New ViewSection())
      sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
      ' The keys are the TAB_ constants; Initialise selects the first by the same key.
      _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
      sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})
      Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
      Dim sections As New List(Of ViewSection)
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
      sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      ' A 35 high section holds the 30 high button bar under the grid, Save last.
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
      sections(1).AddViewColumn(New ViewColumn())
      sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
      ' Below this size the panel scrolls instead of squeezing its contents.
      Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}
    End Function

  End Class

End Namespace
