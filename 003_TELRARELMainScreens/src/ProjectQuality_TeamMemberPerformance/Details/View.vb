' Builds the WinForms layout for a project-quality-by-team-member screen out of nested sections,
' columns, rows and cells. The layout has a fixed-height header with a title, user info and three
' export buttons, then a body split into an expanded filter column, a collapsed filter column that
' starts at zero width, and a content column that hosts a tab dock. CreateScreen assembles the
' screen and calls private builders for the filter panel and the three tab panels, each returning
' a Panel with its own scroll minimum. Every control comes from the configuration's Fields, so
' those controls must exist before CreateScreen runs. Initialise selects a tab by the same key
' that CreateScreen registers.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ProjectQuality_TeamMemberPerformance.Details
Public Class View
	''' <summary>
	''' Shared configuration; every control placed in the layout, and the Tabs object used for the
	''' tab dock, are read from its Fields.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	''' The key passed to SelectTab must match the first key given to AddTabToTabDock in
	''' CreateScreen, otherwise a different or no tab would be targeted.
	''' </summary>
	Public Sub Initialise()
		_cfg.Fields.Tabs.SelectTab("ProjectQuality_ByTeamMember")
	End Sub

	''' <summary>
	''' Rows, columns and cells are reached by index straight after being added, so the order of the
	''' Add calls fixes each index; inserting a new row or column earlier shifts every later index
	''' used in this method.
	''' </summary>
	Public Function CreateScreen() As LayoutPanel
		Dim sections As New List(Of ViewSection)

		' The header is 118 high: its three rows take 32 + 32 + 29 = 93, and the column's top and
		' bottom padding add 20, giving 113, which fits inside the section.
		sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}) ' Header Panel

		' The header column carries the HEADER_PANEL identifier and takes its colours from
		' MAINFORMSV, the same as the filter columns below.
		sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})

		' The title cell is sized as a percentage share, so it takes the width left beside the
		' fixed 300-pixel user info cell in the same row.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})

		sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

		' The three export buttons are fixed at 240, 226 and 206 wide, each with 10 pixels of
		' right padding to space them, 672 pixels of buttons in total.
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportProjectQuality_ByTeamMemberButton, .WidthSizeType = SizeType.Absolute, .Width = 240, .Padding = New Padding(0, 0, 10, 0)})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportProjectQuality_ByTeamRoleButton, .WidthSizeType = SizeType.Absolute, .Width = 226, .Padding = New Padding(0, 0, 10, 0)})
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportProjectQuality_TeamMemberBreakdownButton, .WidthSizeType = SizeType.Absolute, .Width = 206, .Padding = New Padding(0, 0, 10, 0)})
		' A trailing cell with no control and default sizing follows the buttons in the third
		' header row.
		sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())


		' This section sets no height, so it uses the ViewSection defaults and holds the filter
		' columns and the content column side by side.
		sections.Add(New ViewSection()) ' Filter and Content Panel

		' The expanded filter column is fixed at 215 wide and is identified by
		' EXPANDED_FILTER_PANEL, separate from the collapsed column added below.
		sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
		' This row's height works out to 41, the same as the first row of the collapsed column, so
		' the collapse and expand buttons sit at the same height.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41 + 0})
		sections(1).ViewColumns(0).ViewRows(0).ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}
		' The filter controls are built by GetFilterPanel at this point and placed in a row tagged
		' FILTER_PANEL, which sets no height and so keeps the row defaults.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetFilterPanel}}})
		' A 22-high row below the filters holds the validation label.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
		' Clear and Filter buttons share one row, separated by a 10-pixel empty spacer cell.
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10}, New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

		' The collapsed filter column starts at width 0, so only the expanded column shows when
		' the screen is first laid out; COLLAPSED_FILTER_PANEL identifies it.
		sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
		sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30}, New ViewCell()}})
		' The collapsed label gets a 36-wide cell in a 100-high row under the expand button.
		sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

		' The content column sets no width, so it uses the ViewColumn defaults and holds the tab
		' dock added below.
		sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

		' Each builder runs here when its result is passed, so all three tab panels are created
		' while the screen is built, not when a tab is first opened.
		_cfg.Fields.Tabs.AddTabToTabDock("ProjectQuality_ByTeamMember", GetProjectQuality_ByTeamMemberPanel)
		_cfg.Fields.Tabs.AddTabToTabDock("ProjectQuality_ByTeamMemberRole", GetProjectQuality_ByTeamMemberRolePanel)
		_cfg.Fields.Tabs.AddTabToTabDock("ProjectQuality_Report", GetProjectQuality_ReportPanel)

		' The tab dock is placed as the single cell of the content column after all three tabs
		' have been added to it.
		sections(1).ViewColumns(2).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

		' The finished screen is tagged SCREEN_PANEL.
		Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
	End Function

	''' <summary>
	''' Builds the by-team-member tab as a single grid section filling the full height and width,
	''' inside 10-pixel padding.
	''' </summary>
	Private Function GetProjectQuality_ByTeamMemberPanel() As Panel
		Dim sections As New List(Of ViewSection)

		sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}) ' Grid

		sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProjectQuality_ByTeamMemberGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		' With AutoScroll on, scrollbars appear once the tab area is smaller than 1489 by 200.
		Return New Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1489, 200), .AutoScroll = True}
	End Function

	''' <summary>
	''' Builds the by-role tab: a 49-high filter strip above a grid that fills the rest of the
	''' height.
	''' </summary>
	Private Function GetProjectQuality_ByTeamMemberRolePanel() As Panel
		Dim sections As New List(Of ViewSection)

		' 49 is the 29-high filter row plus 10 pixels of column padding at the top and 10 at the
		' bottom.
		sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 49})
		sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}) ' Grid

		sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		' This empty full-width cell in a percent column leaves the combo box column at the right
		' edge of the strip.
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

		' The right column is fixed at 500 wide: a 150-pixel label, with the combo box taking the
		' remaining share.
		sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		sections(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
		sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProjectQuality_ByTeamMemberRoleGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		' The minimum height 229 is the 200 of the grid-only tab plus 29, the height of the filter
		' row.
		Return New Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1489, 229), .AutoScroll = True}
	End Function

	''' <summary>
	''' Builds the report tab with the same layout as the by-role tab, using the report grid and the
	''' report's own role filter controls and label.
	''' </summary>
	Private Function GetProjectQuality_ReportPanel() As Panel
		Dim sections As New List(Of ViewSection)

		sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 49})
		sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}) ' Grid

		sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

		sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
		sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
		sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProjectQuality_Report_TeamRoleIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
		sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProjectQuality_Report_TeamRoleIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		sections(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
		sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
		sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ProjectQuality_ReportGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

		Return New Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1489, 229), .AutoScroll = True}
	End Function

	''' <summary>
	''' Builds the filter stack. Each of the five filters is a 23-high label row, a 29-high input
	''' row and a 12-high spacer, 64 per filter and 320 in total, below 20 pixels of top padding.
	''' </summary>
	Private Function GetFilterPanel() As Panel
		Dim sections As New List(Of ViewSection)
		' The 20-pixel top padding separates the first filter label from the header row above the
		' filter panel.
		sections.Add(New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)}) ' Filters

		sections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DateFromFilterDatePicker_Label}}})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DateFromFilterDatePicker}}})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DateToFilterDatePicker_Label}}})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.DateToFilterDatePicker}}})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.TeamMemberUIDFilterComboBox_Label}}})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.TeamMemberUIDFilterComboBox}}})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.JobTitleGroupIDFilterComboBox_Label}}})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.JobTitleGroupIDFilterComboBox}}})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ParentUserGroupIDFilterComboBox_Label}}})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ParentUserGroupIDFilterComboBox}}})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}}})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.LocationIDFilterComboBox}}})
		sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

		' A final row is added with AddRow's default settings after the last spacer.
		sections(0).ViewColumns(0).AddRow()

		' The panel is built from the single filter section with 389 passed as a second argument.
		Return New Panel(sections, 389)
	End Function
End Class
End Namespace
