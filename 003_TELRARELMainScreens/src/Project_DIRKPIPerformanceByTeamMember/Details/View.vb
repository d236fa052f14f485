' Arranges the controls of a team-member KPI performance screen into a nested layout of sections,
' columns, rows and cells, without creating any control itself: every control comes from the
' Fields of the Configuration given to the constructor. CreateScreen builds a fixed-height header
' band above a second section, which holds a filter sidebar in expanded and collapsed forms beside
' a content column. CreateScreen calls the three private builders to get the filter panel and the
' two tab pages. The tab pages are registered on the shared Tabs object under string keys, and
' Initialise selects one of them by the same key, so CreateScreen is meant to run first. Positions
' are reached by list index throughout, so the order in which sections, columns and rows are added
' is what every later index lookup depends on.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace Project_DIRKPIPerformanceByTeamMember.Details
''' <summary>
''' Keeps no layout state between calls: each builder creates new layout lists and wraps them in a
''' panel, while the controls themselves are always read from the configuration.
''' </summary>
Public Class View

    ''' <summary>
    ''' The only source of controls and of the Tabs helper; set once in the constructor and read by
    ''' every builder, so any control placed in the layout is the instance held by the
    ''' configuration.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only stores the configuration; no layout exists until CreateScreen is called.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the summary tab by its key, which must match the key passed to AddTabToTabDock in
    ''' CreateScreen; within this class that tab is added only there, so calling this before
    ''' CreateScreen asks for a tab that has not yet been registered.
    ''' </summary>
    Public Sub Initialise()

        'Set the initial tab
        _cfg.Fields.Tabs.SelectTab("Project_DIRKPIPerformanceByTeamMemberSummary")

    End Sub

    ''' <summary>
    ''' Builds the whole screen from two sections: section 0 is the 118-pixel header band and
    ''' section 1 holds three columns, the expanded filter sidebar (index 0), the collapsed sidebar
    ''' (index 1) and the content area (index 2). Later statements reach these by index, so
    ''' inserting a section, column or row earlier shifts every index after it. Each call also adds
    ''' both tabs to the shared Tabs object again.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        ' Header height worked through: the three rows added below take 32 + 32 + 29 = 93 pixels,
        ' and the column padding adds 10 above and 10 below, giving 113, which fits inside the
        ' 118-pixel absolute height with 5 to spare.
        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 118
            }
        }

        'Add the header panel
        viewSections(0).AddViewColumn(
            New ViewColumn With {
                    .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        'Add the header panel title
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 32
            }
        )

        ' Title and user info share row 0. Under the SizeType convention the 300-pixel absolute
        ' cell is reserved first and the percent cell takes what remains, so in a 1,200-pixel-wide
        ' column the title gets 1,200 − 20 padding − 300 = 880 pixels.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            }
        )

        ' Added after the title, so the user info sits at the right of the same row with a fixed
        ' width that does not shrink as the window narrows.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 300
            }
        )

        'Add the header panel Sub title
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 32
            }
        )

        ' Row 1 holds only the subtitle, at 100 percent of the width left after the column
        ' padding.
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            }
        )

        'Add header panel Command panel
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            }
        )

        ' Command row (row 2): both export buttons have fixed widths, and the 10-pixel right
        ' padding on each cell is the gap after each button, so together they span 247 + 315 = 562
        ' pixels from the left edge.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.ExportProject_DIRKPIPerformanceByTeamMemberSummaryButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 247,
                .Padding = New Padding(0, 0, 10, 0)
            }
        )

        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.ExportProject_DIRKPIPerformanceByTeamMemberButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 315,
                .Padding = New Padding(0, 0, 10, 0)
            }
        )

        ' An empty cell with no control closes the command row, so any width left after the two
        ' fixed buttons stays blank instead of stretching a button.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell
        )

        'Add the expanded filter panel
        viewSections.Add(New ViewSection)

        ' The expanded sidebar has a fixed width of 215 pixels. Its padding is 5 on the left and
        ' none on the right, so its rows get 210 pixels across before any row padding of their
        ' own.
        viewSections(1).AddViewColumn(
            New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 215,
                .Padding = New Padding(5, 0, 0, 10)
            }
        )

        '---------------------------------------
        'Add the header
        viewSections(1).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .Padding = New Padding(0, 0, 2, 0),
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 41,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelCollapseButton,
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 30
                    }
                }
            }
        )

        'Add the filter panel
        viewSections(1).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = GetFilterPanel()
                    }
                }
            }
        )

        'Add the Filter validation label
        viewSections(1).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 22,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.Filter_ValidationLabel
                    }
                }
            }
        )

        ' Button row: the Clear and Filter cells have no width setting and are separated by a
        ' fixed 10-pixel spacer cell. The row padding of 5 on the left and 10 on the right keeps
        ' both buttons off the sidebar edges.
        viewSections(1).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .Padding = New Padding(5, 0, 10, 0),
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 39,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelClearButton
                    },
                    New ViewCell With {
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 10
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelFilterButton
                    }
                }
            }
        )

        'Add the collapsed filter panel
        viewSections(1).AddViewColumn(
            New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(5, 0, 2, 10),
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 0 'Start with it collapsed
            }
        )

        ' The collapsed sidebar (column 1) starts at width 0, so only the expanded column shows at
        ' first. Its first row puts the 30-pixel expand button beside an empty cell, matching the
        ' 30-pixel collapse button in the expanded header, and both header rows are 41 pixels
        ' tall.
        viewSections(1).ViewColumns(1).AddViewRow(
            New ViewRow With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 41,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelExpandButton,
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 30
                    },
                    New ViewCell
                }
            }
        )

        ' A second fixed row, 100 pixels tall, holds the collapsed-state label in a cell 36 pixels
        ' wide.
        viewSections(1).ViewColumns(1).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 100,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 36
                    }
                }
            }
        )

        'Create a view panel for the content
        viewSections(1).AddViewColumn(
            New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
            }
        )

        ' Both tab pages are built and registered before the TabDock is placed in the content
        ' column below. The keys given here are the ones Initialise uses to choose the starting
        ' tab, so renaming a key here means renaming it there too.
        _cfg.Fields.Tabs.AddTabToTabDock("Project_DIRKPIPerformanceByTeamMemberSummary", GetProject_DIRKPIPerformanceByTeamMemberSummaryPanel())
        ' The second tab page holds the detail grid together with its status filter strip.
        _cfg.Fields.Tabs.AddTabToTabDock("Project_DIRKPIPerformanceByTeamMember", GetProject_DIRKPIPerformanceByTeamMemberPanel())

        ' The content column (index 2) gets a single row whose only cell is the TabDock, so both
        ' tab pages appear in the area to the right of the sidebar columns.
        viewSections(1).ViewColumns(2).AddViewRow(
            New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.Tabs.TabDock
                    }
                }
            }
        )

        'Create the main Panel
        Return New LayoutPanel(viewSections) With {
            .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
        }

    End Function

    ''' <summary>
    ''' Builds the summary tab page from one section, one column and one row, each sized at 100
    ''' percent. It holds only the summary grid, with 10 pixels of column padding on every side and
    ''' 6 below the grid.
    ''' </summary>
    Private Function GetProject_DIRKPIPerformanceByTeamMemberSummaryPanel() As Panel

        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            }
        }

        viewSections(0).AddViewColumn(
                New ViewColumn With {
                    .WidthSizeType = Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New Padding(10, 10, 10, 10)
                }
            )

        '-------------------------------------------------------
        viewSections(0).ViewColumns(0).AddViewRow(
                    New ViewRow With {
                        .HeightSizeType = Windows.Forms.SizeType.Percent,
                        .Height = 100
                    }
                )

        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        ' Read as the WinForms scrollable-control properties, AutoScroll with this minimum size
        ' shows scrollbars once the visible area is narrower than 1,489 or shorter than 200
        ' pixels.
        Return New Panel(viewSections) With {
            .AutoScrollMinSize = New System.Drawing.Size(1489, 200),
            .AutoScroll = True
        }

    End Function

    ''' <summary>
    ''' Builds the detail tab page from two sections: a 39-pixel strip for the status filter, above
    ''' a section sized at 100 percent that holds the detail grid.
    ''' </summary>
    Private Function GetProject_DIRKPIPerformanceByTeamMemberPanel() As Panel

        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 39
            },
            New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
            }
        }

        ' Column 0 of the strip is sized at 100 percent and holds one empty cell. Because it is
        ' added before the fixed 500-pixel column, it takes the leftover width and so keeps the
        ' status filter at the right-hand end of the strip.
        viewSections(0).AddViewColumn(
            New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        '-------------------------------------------------------
        viewSections(0).ViewColumns(0).AddViewRow(
                    New ViewRow With {
                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                        .Height = 29
                    }
                )

        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            }
        )

        '-------------------------------------------------------------
        viewSections(0).AddViewColumn(
            New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 500,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        ' The right-hand column is 500 pixels wide with 10 pixels of padding on each side, leaving
        ' 480 pixels for its single 29-pixel row.
        viewSections(0).ViewColumns(1).AddViewRow(
                    New ViewRow With {
                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                        .Height = 29
                    }
                )

        ' Label and combo box share row 0 of the 500-pixel column. The label is fixed at 180
        ' pixels, so the percent-sized combo box gets the rest: 500 − 20 padding − 180 = 300
        ' pixels.
        viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox_Label,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 180,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        '----------------------------------------------------------
        viewSections(1).AddViewColumn(
            New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        '-------------------------------------------------------
        viewSections(1).ViewColumns(0).AddViewRow(
                    New ViewRow With {
                        .HeightSizeType = Windows.Forms.SizeType.Percent,
                        .Height = 100
                    }
                )

        ' The detail grid fills section 1, with the same 10-pixel column padding and 6-pixel
        ' bottom cell padding as the summary grid.
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With {
                .Control = _cfg.Fields.Project_DIRKPIPerformanceByTeamMemberGrid,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        ' Scrolls like the summary page, with the same 1,489-pixel minimum width and the minimum
        ' height raised from 200 to 229.
        Return New Panel(viewSections) With {
            .AutoScrollMinSize = New System.Drawing.Size(1489, 229),
            .AutoScroll = True
        }

    End Function

    ''' <summary>
    ''' Builds the filter list for the expanded sidebar as one column of rows, stacked top to bottom
    ''' in the order they are added. Each date picker or combo box gets a 23-pixel label row, a
    ''' 29-pixel control row and a 12-pixel spacer. Each check box gets one 29-pixel row and a
    ''' spacer. Eight such groups take 8 × 64 = 512 pixels and the two check-box groups take 2 × 41
    ''' = 82, so the fixed rows total 594 pixels below the section's 20-pixel top padding.
    ''' </summary>
    Private Function GetFilterPanel() As Panel

        ' The 20-pixel top padding separates the first label from the sidebar header row that sits
        ' above this panel.
        Dim viewSections As New List(Of ViewSection) From {
            New ViewSection With {
                .Padding = New Padding(0, 20, 0, 0)
            }
        }

        ' The 5-pixel right padding keeps the filter controls off the right edge of the panel.
        viewSections(0).AddViewColumn(
                New ViewColumn With {
                    .Padding = New Padding(0, 0, 5, 0)
                }
            )

        '----------------------------------------------
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.DateFromFilterDatePicker_Label
                    }
                }
            }
        )

        ' The control row is taller than its label row (29 against 23 pixels), which leaves room
        ' for the picker's box height.
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.DateFromFilterDatePicker
                    }
                }
            }
        )

        ' Spacer rows carry no cell; each one only separates one filter group from the next, so
        ' removing one closes the gap but shifts nothing else.
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.DateToFilterDatePicker_Label
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.DateToFilterDatePicker
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            }
        )


        '----------------------------------------------
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.TeamRoleIDFilterComboBox_Label
                    }
                }
            }
        )

        ' The combo-box groups repeat the same 23/29/12 pattern, so moving a filter means moving
        ' all three of its rows together.
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.TeamRoleIDFilterComboBox
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            }
        )

        '----------------------------------------------
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.TeamMemberUIDFilterComboBox_Label
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.TeamMemberUIDFilterComboBox
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            }
        )

        '----------------------------------------------
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.JobTitleGroupIDFilterComboBox_Label
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.JobTitleGroupIDFilterComboBox
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            }
        )

        '----------------------------------------------
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ParentUserGroupIDFilterComboBox_Label
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ParentUserGroupIDFilterComboBox
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            }
        )

        '----------------------------------------------
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.OfficeIDFilterComboBox_Label
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.OfficeIDFilterComboBox
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            }
        )

        '----------------------------------------------
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.WorkflowTypeIDFilterComboBox_Label
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.WorkflowTypeIDFilterComboBox
                    }
                }
            }
        )

        ' The last two groups differ: one 29-pixel row holds the label in a cell with no width
        ' setting, followed by the check box in a fixed 13-pixel cell, so the box sits after the
        ' label at the right end of the row.
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            }
        )

        '----------------------------------------------
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.HasNoParentProjectFilterCheckBox_Label
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.HasNoParentProjectFilterCheckBox,
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 13
                    }
                }
            }
        )

        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            }
        )


        '----------------------------------------------
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.IsTeamMemberActiveFilterCheckBox_Label
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.IsTeamMemberActiveFilterCheckBox,
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 13
                    }
                }
            }
        )

        ' The spacer after the last check box keeps the same 12-pixel gap used between all the
        ' other groups.
        viewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            }
        )

        ' A final row is appended with no height or cell given here, after all the fixed-height
        ' rows above.
        viewSections(0).ViewColumns(0).AddRow()

        ' The panel built here is the control placed in the FILTER_PANEL row of the expanded
        ' sidebar in CreateScreen.
        Return New Panel(viewSections, 599)

    End Function

End Class
End Namespace
