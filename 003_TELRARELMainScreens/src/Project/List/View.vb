' Builds the Project list screen as a tree of ViewSection, ViewColumn, ViewRow and ViewCell
' descriptions, placing the controls held in the configuration's Fields into it. CreateScreen
' assembles a fixed-height header section above a body section of three columns: an expanded
' filter column, a collapsed filter column that starts at width 0, and a content column holding
' the tab dock. The filter list comes from GetFilterPanel and the grid tab's content from
' GetGridPanel, both called while CreateScreen runs. Initialise selects the "Grid" tab that
' CreateScreen adds, so it relies on CreateScreen having run first. The only state is the
' Configuration passed in, whose Fields the view reads and places but does not create.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports TELRAREL.Main.Screens.Project

Namespace Project.List

    ''' <summary>
    ''' Arranges controls that already exist on the configuration; it never builds them, so changes
    ''' to a control's look or behaviour belong in whatever fills Fields, not here.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Source of every control placed in the layout and of the tab dock that receives the grid
        ''' panel; set once in the constructor and read by every builder method.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab by the same "Grid" key that CreateScreen passes to AddTabToTabDock, so
        ''' the two strings must stay equal and this call belongs after CreateScreen has registered
        ''' the tab.
        ''' </summary>
        Public Sub Initialise()

            _cfg.Fields.Tabs.SelectTab("Grid")

        End Sub

        ''' <summary>
        ''' Returns the whole screen as one LayoutPanel tagged SCREEN_PANEL, and as a side effect
        ''' adds the grid panel to the configuration's tab dock.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Sections are reached later by position, so sections(0) is the header and sections(1)
            ' the body only because they are added in that order.
            Dim sections As New List(Of ViewSection)

            ' The header's three rows total 32 + 32 + 29 = 93 pixels; with the column's 10-pixel
            ' top and bottom padding that is 113, inside the section's fixed 118.
            sections.Add(New ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 118
                    })

            ' The header column carries the HEADER_PANEL Id and the shared MAINFORMSV colours;
            ' every later ViewColumns(0) and ViewRows(n) call in this section refers back to what
            ' is added here.
            sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' Row 0 pairs a title cell at 100 percent width with a fixed 300-pixel user-info cell
            ' at the right end of the same row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
            ' ViewRows(1) and ViewRows(2) in the following lines depend on these AddViewRow calls
            ' keeping their order; inserting a row above would shift which row those indexes
            ' reach.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The three action buttons each get a fixed 160-pixel cell with 10 pixels of right
            ' padding, so together they take 480 pixels from the left edge.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddProjectButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddProject_CopyButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' A trailing cell with no control and no size set comes after the three buttons,
            ' leaving the rest of the row empty.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

            ' The body section sets no height type, unlike the header's absolute 118, and its
            ' three columns are added in a fixed order that later ViewColumns(1) and
            ' ViewColumns(2) indexes depend on.
            sections.Add(New ViewSection)
            ' The expanded filter column is a fixed 215 pixels wide, while the collapsed column
            ' added below starts at width 0, so on first layout the expanded form is the one that
            ' shows.
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
            ' Top row of the expanded filter: its label takes the space left over after the
            ' collapse button's fixed 30-pixel cell.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .Padding = New Padding(0, 0, 2, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                        },
                        New ViewCell With {
                            .Control = _cfg.Fields.FilterPanelCollapseButton,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 30
                        }
                    }
                    })
            ' The filter list row is the only row in this column with no height set, and the only
            ' one tagged FILTER_PANEL; the three fixed rows around it take 41 + 22 + 39 = 102
            ' pixels.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = GetFilterPanel()
                        }
                    }
                })
            ' A fixed 22-pixel row under the filter list for the validation label, between the
            ' list and the Clear and Filter buttons.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 22,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.Filter_ValidationLabel
                        }
                    }
                })
            ' Clear and Filter sit on one row with an empty 10-pixel cell between them; neither
            ' button cell has a width set.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                    .Padding = New Padding(5, 0, 10, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 39,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.FilterPanelClearButton
                        },
                        New ViewCell With {
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 10
                        },
                        New ViewCell With {
                            .Control = _cfg.Fields.FilterPanelFilterButton
                        }
                        }
                    })
            ' Collapsed filter column, tagged COLLAPSED_FILTER_PANEL, with the same colours as the
            ' expanded one but an absolute width of 0.
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
            ' The expand button mirrors the collapse button's 30-pixel cell in the expanded
            ' column, followed by an empty cell with no size set.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.FilterPanelExpandButton,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 30
                        },
                        New ViewCell
                        }
                    })
            ' A fixed 100-pixel row holds the collapsed-state label in a 36-pixel cell beneath the
            ' expand button.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 100,
                .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {
                            .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 36
                        }
                    }
                })

            ' The content column sets no width, unlike the two filter columns, and as the third
            ' column added it is reached below as ViewColumns(2).
            sections(1).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
            })

            ' GetGridPanel runs here, so every CreateScreen call builds a fresh grid panel and
            ' hands it to the tab dock under the "Grid" key that Initialise selects.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            ' The content column holds only the tab dock, so the grid reaches the screen through
            ' the tab added just above rather than through a cell of its own.
            sections(1).ViewColumns(2).AddViewRow(New ViewRow With {
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                    }
            })

            ' The second constructor argument is passed as Nothing, as it is for both inner panels
            ' built below.
            Return New LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Wraps the grid in a single 100 percent section, column, row and cell, with 10 pixels of
        ''' padding all round and 6 pixels more below the grid.
        ''' </summary>
        Private Function GetGridPanel() As Panel

            Dim sections As New List(Of ViewSection)

            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                })
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' AutoScrollMinSize and AutoScroll are the WinForms scrolling properties; with them
            ' the panel asks for scrolling once its area falls below 1489 by 200 pixels instead of
            ' squeezing the grid smaller.
            Dim p As New Panel(sections, Nothing, Nothing) With {.AutoScrollMinSize = New System.Drawing.Size(1489, 200), .AutoScroll = True}

            Return p

        End Function

        ''' <summary>
        ''' Stacks the filter controls in one column, each as a 23-pixel label row, a 29-pixel
        ''' control row and a 12-pixel spacer; every such group adds 64 pixels of fixed height.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            Dim sections As New List(Of ViewSection)

            ' The 20-pixel top padding puts a gap between the filter list and the 41-pixel header
            ' row of the expanded column that contains it.
            sections.Add(New ViewSection With {.Padding = New Padding(0, 20, 0, 0)})

            ' The 5-pixel right padding keeps the controls clear of the filter column's right
            ' edge.
            sections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

            ' Every label row and control row from here on holds a single cell with no width set,
            ' except the client selector and checkbox rows further down.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.TaxContactUIDFilterComboBox_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.TaxContactUIDFilterComboBox}
                    }
                })
            ' Spacer rows hold no cells and only add 12 pixels of fixed height between filter
            ' groups.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.AdminUIDFilterComboBox_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.AdminUIDFilterComboBox}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector_Label}
                    }
                })
            ' The client selector shares its row with a fixed 28-pixel button; the selector's
            ' 3-pixel right padding separates them and the button's 6-pixel bottom padding trims
            ' its height within the 29-pixel row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
                        New ViewCell With {.Control = _cfg.Fields.ClientIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.FilterWorkflowStatusIDFilterComboBox_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.FilterWorkflowStatusIDFilterComboBox}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.FilterTaxYearFilterComboBox_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.FilterTaxYearFilterComboBox}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.TaxAuthorityIDFilterComboBox_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.TaxAuthorityIDFilterComboBox}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.ProjectTypeIDFilterComboBox_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.ProjectTypeIDFilterComboBox}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' The checkbox filter breaks the label-then-control pattern: its label and a fixed
            ' 13-pixel checkbox share one 29-pixel row, so this group is 41 pixels rather than 64.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.HasNoParentProjectFilterCheckBox_Label},
                        New ViewCell With {.Control = _cfg.Fields.HasNoParentProjectFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.OfficeIDFilterComboBox_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.OfficeIDFilterComboBox}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.ProjectComplexityIDFilterComboBox_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.ProjectComplexityIDFilterComboBox}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.AssignedToUIDFilterComboBox_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.AssignedToUIDFilterComboBox}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.TeamMemberUIDFilterComboBox_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.TeamMemberUIDFilterComboBox}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.ProjectStatusIDFilterComboBox_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.ProjectStatusIDFilterComboBox}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.CompletedDateFromFilterDatePicker_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.CompletedDateFromFilterDatePicker}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 23,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.CompletedDateToFilterDatePicker_Label}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 29,
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.CompletedDateToFilterDatePicker}
                    }
                })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
            ' The last spacer is followed by a row added through AddRow with no arguments, unlike
            ' every other row here, which passes a configured ViewRow.
            sections(0).ViewColumns(0).AddRow()

            ' The fixed rows above come to 14 groups of 64 pixels plus the 41-pixel checkbox
            ' group, 937 pixels in all, before the section's 20-pixel top padding.
            Dim p As New Panel(sections, 948, Nothing)

            Return p

        End Function

    End Class

End Namespace
