Imports RalnoRo.WinForms.Layout.Views

Namespace DBUser_TeamMember.Details

  ''' <summary>
  ''' Builds the details screen: a header, a collapsible filter panel and a tab dock holding the grid panel. Every control
  ''' comes from Configuration.Fields; this class only positions them.
  ''' </summary>
  Public Class View

    ''' <summary>
    ''' This is set once by the constructor. Every method reads controls from _cfg.Fields, so Fields
    ''' must exist before the screen is built.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' The "Main" tab is only added in CreateScreen, so this runs after it.
    ''' </summary>
    Public Sub Initialise()
      ' The key "Main" must match the key that CreateScreen passes to AddTabToTabDock.
      _cfg.Fields.Tabs.SelectTab("Main")
    End Sub

    ''' <summary>
    ''' The layout has two sections: an 88-high header and a body section with no size set. The body
    ''' holds three columns.
    ''' </summary>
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

      ' No height is given here, unlike the 88-high header section.
      sections.Add(New ViewSection())
      ' The body columns are, in this order: expanded filters, collapsed filters and content.
      sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
      ' The top row of the expanded column is 41 high and pairs the filter label with the 30-wide
      ' collapse button. That button is also the start point SelectFirstFilter searches from.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
      ' Configuration.Refresh finds this row by FILTER_PANEL to reset its scrollbars.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetFilterPanel()}}})
      ' A 22-high row holds the filter validation label under the filters.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
      ' Clear sits on the left and Filter on the right, kept apart by an empty 10-wide cell.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}}})
      ' Width 0 hides the collapsed column, so the screen opens with the filters expanded.
      sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
      ' The collapsed column's top row is also 41 high and holds the 30-wide expand button plus an
      ' empty cell.
      sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, New ViewCell()}})
      ' Under it, a 100-high row holds the collapsed filter label in a 36-wide cell.
      sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})
      ' Configuration looks up this CONTENT_PANEL id both for the Screen property and in
      ' SetContentPanelVisibility.
      sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
      ' The keys are the TAB_ constants; Initialise selects the first by the same key.
      _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
      ' The content column has one row holding the tab dock, which by now contains the "Main"
      ' panel.
      sections(1).ViewColumns(2).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})
      ' The whole layout is returned with the SCREEN_PANEL id.
      Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' The Main tab has three sections stacked top to bottom: a 49-high select bar, the grid
    ''' filling the rest, and a 35-high bar for Cancel and Save.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
      Dim sections As New List(Of ViewSection)
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 49})
      ' This 550-wide column loses 20 to left and right padding, leaving 530. The two 160-wide
      ' buttons use 320 of that, and the 100% cell fills the other 210.
      sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 550, .Padding = New Padding(10, 10, 10, 0)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Main_SelectAllButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 6)})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Main_DeselectAllButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 6)})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
      ' A second 100% column takes the width left beside the fixed 550 column.
      sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100})
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
      ' The grid sits in a 100% row padded 10 on every side, with 6 more below it.
      sections(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
      sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      ' A 35 high section holds the 30 high button bar under the grid, Save last.
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
      sections(2).AddViewColumn(New ViewColumn())
      sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
      ' The empty leading cell takes the spare width, which pushes the two 100-wide buttons to the
      ' right edge.
      sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
      sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
      sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
      ' Below this size the panel scrolls instead of squeezing its contents.
      Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing) With {.AutoScrollMinSize = New Size(1150, 240), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' There are four filters of 23 + 29 + 12 = 64 each, 256 in total, under 20 of top padding, so
    ''' the fixed rows take 276.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
      Dim sections As New List(Of ViewSection) From {New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)}}
      sections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
      ' Each filter takes a 23 label row, a 29 control row and a 12 spacer.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.TeamMemberUIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.TeamMemberUIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      ' The filters run top to bottom in the same order as their handlers in Controller: team
      ' member, leave approver, alternative leave approver, coach.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.NewLeaveApproverUIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.NewLeaveApproverUIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.NewAlternativeLeaveApproverUIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.NewAlternativeLeaveApproverUIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.NewCoachUIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.NewCoachUIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      ' The last row takes the space left below the filters.
      sections(0).ViewColumns(0).AddRow()
      ' The panel is built from the single section with 281 as its second argument.
      Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, 281, Nothing)
    End Function

  End Class

End Namespace
