' Builds the layout of the legacy project list screen as nested sections, columns, rows and cells.
' Every control it places comes from the shared configuration's Fields. CreateScreen returns the
' whole screen: a fixed-height header band over a second section with an expanded filter column, a
' collapsed filter column and a content column. GetFilterPanel and GetGridPanel build the inner
' panels that CreateScreen puts into the filter row and into a tab named "Grid". Initialise
' selects that tab by the same name, so the two strings must stay in step.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace LegacyProject.List
    Public Class View
        ''' <summary>
        ''' Configuration given by the caller. The view only arranges the controls and the tab host
        ''' read from its Fields, plus the layout panels it builds itself.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab that CreateScreen registers through AddTabToTabDock. The name here must
        ''' match the one used there, or it will not refer to the grid tab.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

#Region "View"

        ''' <summary>
        ''' Assembles the screen from the top down. Later steps reach columns and rows by position
        ''' (ViewColumns(2), ViewRows(2) and so on), so each index depends on the order of the Add
        ''' calls before it. Inserting a row or column earlier shifts every index after it.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header section is fixed at 118 pixels. Its three rows add up to 32 + 32 + 29 =
            ' 93, and the column's 10 top and 10 bottom padding bring that to 113, leaving 5
            ' pixels of slack before the rows outgrow the section.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 118
                }
            }

            ' One header column, coloured from MAINFORMSV, with 10 pixels of padding on every side
            ' around the three rows below.
            sections(0).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })

            ' The first header row, index 0, which the two ViewRows(0) calls below fill.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            })
            ' The title cell is sized at 100 percent, while the user info cell beside it is a
            ' fixed 300 pixels, so the title gets the width left after the user info.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            })
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = SizeType.Absolute,
                .Width = 300
            })

            ' The second header row, index 1, holds only the subtitle across the full width.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            })
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })
            ' The export button has a fixed 160-pixel cell with 10 pixels of right padding, so the
            ' gap after it stays constant however wide the header is.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ExportReportButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)
            })
            ' An empty cell with default sizing follows the fixed-width button and takes the rest
            ' of the row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' The second section has no height settings, unlike the 118-pixel header. Its three
            ' columns are added in the order expanded filter, collapsed filter, content, and
            ' ViewColumns(0), (1) and (2) below rely on that order.
            sections.Add(New ViewSection())

            ' The expanded filter column is a fixed 215 pixels wide and uses the same colours as
            ' the header band.
            sections(1).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .WidthSizeType = SizeType.Absolute,
                .Width = 215,
                .Padding = New Padding(5, 0, 0, 10)
            })

            ' The header row of the expanded column. The label takes the width beside a 30-pixel
            ' collapse button, inside 2 pixels of right padding.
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

            ' This row gives no height, unlike its fixed-height neighbours, so its size comes from
            ' the row defaults. It holds the panel built by GetFilterPanel.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = GetFilterPanel()
                    }
                }
            })

            ' A fixed 22-pixel row below the filters reserves room for the validation label.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 22,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.Filter_ValidationLabel
                    }
                }
            })

            ' The Clear and Filter buttons share this row, separated by a 10-pixel empty spacer
            ' cell. Neither button has a width setting, so both use the default cell sizing.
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

            ' The collapsed filter column starts at zero width, so when the screen is created only
            ' the expanded column of the two shows. It uses the same colours as the expanded
            ' column.
            sections(1).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(5, 0, 2, 10),
                .WidthSizeType = SizeType.Absolute,
                .Width = 0
            })

            ' Matches the 41-pixel height of the expanded column's header row: a 30-pixel expand
            ' button followed by an empty filler cell.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 41,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelExpandButton,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 30
                    },
                    New ViewCell()
                }
            })

            ' The collapsed label gets a fixed 36-pixel cell in a 100-pixel-high row, in place of
            ' the full filter panel.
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

            ' The content column has no width settings, unlike the fixed 215 and 0 of the two
            ' filter columns beside it.
            sections(1).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
            })

            ' The grid panel is registered as the "Grid" tab before the tab host is placed in the
            ' content cell, so the host already holds it when the layout is built. Initialise
            ' later selects this tab by the same name.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

            ' The tab host is the only control in the content column, and its single row carries
            ' no height settings.
            sections(1).ViewColumns(2).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.Tabs.TabDock
                    }
                }
            })

            ' Both sections go into one list: the header at index 0 and the filter and content
            ' section at index 1.
            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the panel shown in the "Grid" tab. It has one section, one column and one row,
        ''' each at 100 percent, and the grid is its only cell.
        ''' </summary>
        Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }

            ' 10 pixels of padding on every side of the grid's column.
            sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            })
            ' The grid's cell adds 6 pixels of bottom padding on top of the column's 10.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.Grid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            ' AutoScroll with a minimum scroll size of 1489 by 200 pixels. When the tab area is
            ' smaller than that, the panel scrolls instead of squeezing the grid below it.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {
                .AutoScrollMinSize = New Size(1489, 200),
                .AutoScroll = True
            }
        End Function

        ''' <summary>
        ''' Builds the filter column's contents as one vertical stack. Each filter gets a 23-pixel
        ''' label row, a 29-pixel control row and a 12-pixel spacer, 64 pixels per filter.
        ''' </summary>
        Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            ' The section's 20-pixel top padding separates the first filter label from the
            ' expanded column's header row above it.
            Dim sections As New List(Of ViewSection) From {
                New ViewSection With {
                    .Padding = New Padding(0, 20, 0, 0)
                }
            }

            ' 5 pixels of right padding on the single column holding every filter row.
            sections(0).AddViewColumn(New ViewColumn With {
                .Padding = New Padding(0, 0, 5, 0)
            })

            ' The first label, control and spacer triple. The same triple repeats below for each
            ' filter, so a new filter added in the same form keeps the spacing even.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FileHolderUIDFilterComboBox_Label
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FileHolderUIDFilterComboBox
                    }
                }
            })
            ' A 12-pixel spacer row with no cells, repeated after every control row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ClientIDFilterSelector_Label
                    }
                }
            })
            ' The client selector shares its row with a 28-pixel button. The selector has 3 pixels
            ' of right padding as a gap and no width setting, so it takes the rest of the row. The
            ' button's cell has 6 pixels of bottom padding.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ClientIDFilterSelector,
                        .Padding = New Padding(0, 0, 3, 0)
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.ClientIDFilterSelector_Button,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 28,
                        .Padding = New Padding(0, 0, 0, 6)
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            ' Each filter from here down follows the same 23, 29 and 12 pixel pattern with a
            ' single control per row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterTaxYearFilterComboBox_Label
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterTaxYearFilterComboBox
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ProjectTypeIDFilterComboBox_Label
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ProjectTypeIDFilterComboBox
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.OfficeIDFilterComboBox_Label
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.OfficeIDFilterComboBox
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.TaxContactUIDFilterComboBox_Label
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.TaxContactUIDFilterComboBox
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.AdminUIDFilterComboBox_Label
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.AdminUIDFilterComboBox
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ProjectComplexityIDFilterComboBox_Label
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.ProjectComplexityIDFilterComboBox
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.LegacyProjectStatusIDFilterComboBox_Label
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.LegacyProjectStatusIDFilterComboBox
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.TeamMemberUIDFilterComboBox_Label
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.TeamMemberUIDFilterComboBox
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            ' The convertible checkbox differs from the filters above. Its label and a 13-pixel
            ' checkbox share one 29-pixel row with no separate label row, and the label comes
            ' first.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.IsConvertibleFilterCheckBox_Label
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.IsConvertibleFilterCheckBox,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 13
                    }
                }
            })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            ' Closes the stack with one more row added through AddRow, the only row here not built
            ' from a ViewRow. The fixed rows above total ten filters at 64 pixels plus 29 + 12 for
            ' the checkbox, 681 pixels.
            sections(0).ViewColumns(0).AddRow()

            ' Unlike GetGridPanel, which sets AutoScroll properties, this panel is built from the
            ' sections together with the value 692.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, 692)
        End Function

#End Region

    End Class
End Namespace
