' Lays out the project efficiency screen as nested sections, columns, rows and cells, each sized
' in absolute pixels or as a percentage. CreateScreen builds a 118-pixel header with title labels
' and four export buttons. Below it sits a body with an expanded filter column, a zero-width
' collapsed filter column and a content column holding a tab dock. The body calls the private
' builders: GetFilterPanel fills the expanded column, and four panel builders each give one report
' tab its filter combos and grid. Labels, buttons, combos and grids all come from the
' configuration's Fields, which this class only positions.
Imports RalnoRo.WinForms.Layout
Imports TELRAREL.Common.Extensions
Imports System.Drawing

Namespace ProjectEfficiency.Details
	''' <summary>
	''' Keeps no layout state of its own. Every builder reads controls from _cfg.Fields when it runs
	''' and returns a freshly built set of sections. The one exception is the tabs that CreateScreen
	''' adds to _cfg.Fields.Tabs.
	''' </summary>
	Public Class View
#Region "Initialisation"
		''' <summary>
		''' The configuration is stored as given. Later calls dereference _cfg.Fields without a
		''' check, so a Nothing config fails on the first call to Initialise or CreateScreen, not
		''' here.
		''' </summary>
		Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' ReadOnly, so the configuration the view builds from is fixed once the constructor has
		''' run.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#End Region

#Region "Base View"

		''' <summary>
		''' Selects the tab by the key "ProjectEfficiency_ByTeamMember", the same key that
		''' CreateScreen registers first with AddTabToTabDock. Renaming one string without the other
		''' leaves this call pointing at a different key.
		''' </summary>
		Public Sub Initialise()
			_cfg.Fields.Tabs.SelectTab("ProjectEfficiency_ByTeamMember")
		End Sub

		''' <summary>
		''' Builds the whole screen top to bottom. As a side effect it registers the four report
		''' tabs on _cfg.Fields.Tabs, so each further call adds those four keys again.
		''' </summary>
		Public Function CreateScreen() As Panels.LayoutPanel
			' Section 0 is the header, fixed at 118 pixels. Its three rows add to 93 pixels (32 +
			' 32 + 29); with the column's 10 pixels of top and bottom padding that makes 113,
			' within the 118.
			Dim sections As New List(Of Views.ViewSection) From {
				New Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
			}

			' The header is the only column in section 0, coloured from MAINFORMSV and tagged with
			' the library's HEADER_PANEL Id. Rows are then reached by index, so the order of the
			' AddViewRow calls fixes which index each row gets.
			sections(0).AddViewColumn(New Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
			' Row 0 pairs the title label, sized at 100 percent, with a user info label fixed at
			' 300 pixels, so any width beyond the fixed cell belongs to the title.
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})


			' Row 1 carries the subtitle alone across the row.
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})


			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' Row 2 holds the export buttons in the same order the tabs are registered below: by
			' team member, by client, by project, then overall. Their widths of 315, 301, 308 and
			' 301 add to 1225 pixels, and each has 10 pixels of right padding as the gap before
			' the next button.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ExportProjectEfficiency_ByTeamMemberButton, .WidthSizeType = SizeType.Absolute, .Width = 315, .Padding = New Padding(0, 0, 10, 0)})
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ExportProjectEfficiency_ByClientButton, .WidthSizeType = SizeType.Absolute, .Width = 301, .Padding = New Padding(0, 0, 10, 0)})
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ExportProjectEfficiency_ByProjectButton, .WidthSizeType = SizeType.Absolute, .Width = 308, .Padding = New Padding(0, 0, 10, 0)})
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ExportProjectEfficiencyButton, .WidthSizeType = SizeType.Absolute, .Width = 301, .Padding = New Padding(0, 0, 10, 0)})
			' The trailing cell holds no control and sets no size, leaving the rest of the row
			' after the buttons empty.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell)

			' Section 1 is the body and, unlike the 118-pixel header, sets no height. Its three
			' columns are added as expanded filter, collapsed filter, then content, which is the
			' order that ViewColumns(0), (1) and (2) below rely on.
			sections.Add(New Views.ViewSection())

			' The expanded filter column is fixed at 215 pixels and uses the same MAINFORMSV
			' colours as the header.
			sections(1).AddViewColumn(New Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})

			' The column's top row is 41 pixels high. The expanded filter label takes whatever the
			' 30-pixel collapse button leaves.
			sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
																													   New Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
																													}})
			' The filter row sets no height, unlike its 41-, 22- and 39-pixel neighbours, and
			' carries the FILTER_PANEL Id. Its single cell holds the panel that GetFilterPanel
			' builds.
			sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = GetFilterPanel()}}})

			' A 22-pixel row under the filters is reserved for the validation label.
			sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
			' The action row is 39 pixels high. It holds the clear button, a 10-pixel empty spacer
			' cell, then the filter button, with 5 pixels of left padding and 10 of right.
			sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
																														   New Views.ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
																														   New Views.ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
																														}})

			' The collapsed filter column starts at width 0, so at first only the 215-pixel
			' expanded column takes space. The two columns carry distinct Ids from the library's
			' constants and share the same colours.
			sections(1).AddViewColumn(New Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
			' Its top row mirrors the expanded column's 41-pixel first row. A 30-pixel expand
			' button stands where the collapse button was, followed by an empty cell.
			sections(1).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
																															 New Views.ViewCell()
																														   }
														  }
			)
			' A 100-pixel row holds the collapsed filter label in a cell 36 pixels wide.
			sections(1).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

			' The content column sets no width, unlike the two filter columns at 215 and 0 pixels.
			sections(1).AddViewColumn(New Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
			' The four report tabs are registered under string keys before the tab dock is placed
			' in the content column. The first key is the one Initialise selects, and each panel
			' comes from its own builder below.
			_cfg.Fields.Tabs.AddTabToTabDock("ProjectEfficiency_ByTeamMember", GetProjectEfficiency_ByTeamMemberPanel())
			_cfg.Fields.Tabs.AddTabToTabDock("ProjectEfficiency_ByClient", GetProjectEfficiency_ByClientPanel())
			_cfg.Fields.Tabs.AddTabToTabDock("ProjectEfficiency_ByProject", GetProjectEfficiency_ByProjectPanel())
			_cfg.Fields.Tabs.AddTabToTabDock("ProjectEfficiency", GetProjectEfficiencyPanel())
			' The content column's one row holds the tab dock, which by now carries the four tabs
			' added above.
			sections(1).ViewColumns(2).AddViewRow(New Views.ViewRow With {.ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

			' The finished sections go into a LayoutPanel tagged with the SCREEN_PANEL Id, and
			' this is what the caller receives. The registered tabs stay on _cfg.Fields.Tabs.
			Return New Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
		End Function

		''' <summary>
		''' Builds the by-team-member tab: a 68-pixel filter strip above a grid. The four tab
		''' builders share one pattern and differ only in their filter rows, strip height and scroll
		''' height.
		''' </summary>
		Private Function GetProjectEfficiency_ByTeamMemberPanel() As Panels.Panel

			' Strip height follows the filter count. Two 29-pixel rows make 58 pixels, plus 10
			' gives 68; the three-filter tabs use 87 plus 10, or 97. The second section is sized
			' at 100 percent for the grid.
			Dim sections As New List(Of Views.ViewSection) From {New Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 68},
																 New Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
																}

			' The left column is 100 percent wide and holds only an empty 29-pixel cell, acting as
			' the spacer beside the fixed 500-pixel filter column added next.
			sections(0).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

			' In this 500-pixel filter column, each row pairs a 150-pixel label with a combo box
			' sized at 100 percent. That leaves the combo 350 pixels after the label, before
			' padding.
			sections(0).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

			sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' Row 0 is the job title group filter. The 6-pixel bottom padding on both cells
			' separates it from the next row.
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' Row 1 is the parent user group filter. Rows are addressed by index, so a new filter
			' row must be added with AddViewRow before its cells are added at the next index.
			sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' The grid section has one full-width column whose single 100-percent row holds the
			' by-team-member grid.
			sections(1).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByTeamMemberGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' AutoScroll is set with a minimum scroll size of 1489 by 258. The 258 is 29 pixels
			' less than the 287 used by the three-filter tabs, matching one fewer filter row; the
			' 1489 width is the same in all four tabs.
			Return New Panels.Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1489, 258), .AutoScroll = True}

		End Function

		''' <summary>
		''' Builds the by-client tab with three filter rows, hence the 97-pixel strip.
		''' </summary>
		Private Function GetProjectEfficiency_ByClientPanel() As Panels.Panel

			Dim sections As New List(Of Views.ViewSection) From {New Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 97},
																 New Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
																}

			sections(0).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

			sections(0).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

			sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' The client filter comes first. Job title group and parent user group follow at row
			' indexes 1 and 2, the same two filters the by-team-member tab has at 0 and 1.
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByClient_ClientIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByClient_ClientIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(1).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByClientGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' With three filter rows here, the scroll minimum height is 287 rather than 258.
			Return New Panels.Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1489, 287), .AutoScroll = True}

		End Function

		''' <summary>
		''' Builds the by-project tab with two filters, client then project. It therefore uses the
		''' same 68-pixel strip and 258-pixel scroll height as the by-team-member tab.
		''' </summary>
		Private Function GetProjectEfficiency_ByProjectPanel() As Panels.Panel

			Dim sections As New List(Of Views.ViewSection) From {New Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 68},
																 New Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
																}

			sections(0).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

			sections(0).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

			sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByProject_ClientIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByProject_ClientIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByProject_ProjectIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByProject_ProjectIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(1).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ByProjectGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			Return New Panels.Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1489, 258), .AutoScroll = True}

		End Function

		''' <summary>
		''' Builds the overall tab with three filters: client, project and team role. Like the
		''' by-client tab, it uses a 97-pixel strip and a scroll height of 287.
		''' </summary>
		Private Function GetProjectEfficiencyPanel() As Panels.Panel

			Dim sections As New List(Of Views.ViewSection) From {New Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 97},
																 New Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
																}

			sections(0).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

			sections(0).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

			sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ClientIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ClientIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ProjectIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_ProjectIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(1).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' The team role filter appears on this tab alone among the four.
			sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_TeamRoleIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiency_TeamRoleIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(1).AddViewColumn(New Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell With {.Control = _cfg.Fields.ProjectEfficiencyGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			Return New Panels.Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(1489, 287), .AutoScroll = True}

		End Function

		''' <summary>
		''' Builds the stacked filter list for the expanded filter column: two date pickers, two
		''' completion check boxes, four combo boxes and an active team member check box.
		''' </summary>
		Private Function GetFilterPanel() As Panels.Panel

			' The single section opens with 20 pixels of top padding above the first label.
			Dim sections As New List(Of Views.ViewSection) From {New Views.ViewSection With {.Padding = New Padding(0, 20, 0, 0)}}

			' There is one column with 5 pixels of right padding. Every control goes in it on a
			' row of its own, so the on-screen order of the filters is the order of the AddViewRow
			' calls below.
			sections(0).AddViewColumn(New Views.ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
			' Each labelled filter takes a 23-pixel label row, a 29-pixel control row and a
			' 12-pixel gap row, 64 pixels in all. Six such filters make 384 pixels. Three check
			' box rows with their gaps add 3 × 41 = 123, bringing the fixed rows to 507 pixels.
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.DateFromFilterDatePicker_Label}}})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.DateFromFilterDatePicker}}})
			' Gap rows carry no cells, only height, and separate one filter from the next.
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.DateToFilterDatePicker_Label}}})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.DateToFilterDatePicker}}})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
			' A check box row puts its label and a 13-pixel check box side by side in one 29-pixel
			' row, instead of stacking a label row above the control.
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.IsCompleteFilterCheckBox_Label},
																																															New Views.ViewCell With {.Control = _cfg.Fields.IsCompleteFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
																																														   }})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.IsNotCompleteFilterCheckBox_Label},
																																															New Views.ViewCell With {.Control = _cfg.Fields.IsNotCompleteFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
																																														   }})


			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.TeamMemberUIDFilterComboBox_Label}}})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.TeamMemberUIDFilterComboBox}}})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}}})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox}}})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.OfficeID_ServiceLineIDFilterComboBox_Label}}})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.OfficeID_ServiceLineIDFilterComboBox}}})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.OfficeIDFilterComboBox_Label}}})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.OfficeIDFilterComboBox}}})
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


			' The active team member check box is the last filter, followed by its 12-pixel gap.
			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.IsTeamMemberActiveFilterCheckBox_Label},
																																															New Views.ViewCell With {.Control = _cfg.Fields.IsTeamMemberActiveFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
																																														   }})

			sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

			' The final row is added with AddRow and no settings after the 507 pixels of fixed
			' rows. It is the only row in this panel without an explicit height.
			sections(0).ViewColumns(0).AddRow()

			Return New Panels.Panel(sections, 512)
		End Function
#End Region

	End Class
End Namespace
