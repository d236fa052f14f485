' Builds the WinForms layout for one screen: a fixed-height header with export buttons, a filter
' column that can switch between expanded and collapsed forms, and a content area where three
' tabbed grid panels are hosted. Every control comes from the Fields of the Configuration held in
' _cfg, and View only arranges them. CreateScreen nests ViewSection, ViewColumn, ViewRow and
' ViewCell objects, calls GetFilterPanel and the three Get...Panel functions to build the
' sub-layouts, and wraps everything in a LayoutPanel. Initialise selects a tab by the same string
' key that CreateScreen passes to AddTabToTabDock, so the two literals must stay identical.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace Project_DIHKPIPerformance.Details
  ''' <summary>
  ''' Arranges the screen's controls and holds no state beyond the configuration, so each call to
  ''' CreateScreen builds new layout objects around the same control instances.
  ''' </summary>
  Public Class View
    ''' <summary>
    ''' Every control placed in the layout is read from _cfg.Fields, so this view and the
    ''' configuration must agree on which fields exist.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Only stores the configuration; no layout is built until CreateScreen is called.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Uses the key of the first tab that CreateScreen registers; if either string is renamed
    ''' without the other, this selection no longer targets that tab.
    ''' </summary>
    Public Sub Initialise()
      _cfg.Fields.Tabs.SelectTab("Project_DIHKPIPerformanceSummary")
    End Sub

#Region " Screen "

    ''' <summary>
    ''' Sections, columns and rows are addressed by list index right after they are added, so each
    ''' index depends on insertion order. Inserting a new section, column or row earlier shifts
    ''' every later index, and the cells would then land in the wrong place.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

      ' --------------------------------------------------------------------------------------------------------------------------
      '                           MAIN VIEW
      ' --------------------------------------------------------------------------------------------------------------------------

      Dim mainViewSections As New List(Of ViewSection)

      'Add the title header
      mainViewSections.Add(
          New ViewSection With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 118
          }
        )

      ' Section 0 is the header. Its three rows take 32 + 32 + 29 = 93 of the section's 118
      ' pixels, and this column's 10-pixel top and bottom padding take 20 more.
      mainViewSections(0).AddViewColumn(
            New ViewColumn With {
              .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
              .BackColor = MAINFORMSV.ApplicationColor,
              .ForeColor = MAINFORMSV.ForeColor,
              .Padding = New Padding(10, 10, 10, 10)
             }
          )

      ' Header row 0 pairs the title with the user info label on a single line.
      mainViewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
              .HeightSizeType = SizeType.Absolute,
              .Height = 32
            }
          )
      ' The title is sized by percent and the user info cell by a fixed 300 pixels, so the title
      ' takes the width left over after the user info.
      mainViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
              New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
                }
              )

      mainViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
              New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = SizeType.Absolute,
                .Width = 300
                }
              )

      ' Header row 1 holds only the subtitle, which spans the full width of the column.
      mainViewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
              .HeightSizeType = SizeType.Absolute,
              .Height = 32
            }
          )
      mainViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
              New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
                }
              )


      ' Header row 2 is the button bar. At 29 pixels it is shorter than the two label rows above
      ' it.
      mainViewSections(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
              .HeightSizeType = SizeType.Absolute,
              .Height = 29
            }
          )

      ' Each export button has a fixed width and a 10-pixel right padding that acts as the gap
      ' before the next button.
      mainViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
              New ViewCell With {
                .Control = _cfg.Fields.ExportProject_DIHKPIPerformanceSummaryButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 281,
                .Padding = New Padding(0, 0, 10, 0)
                }
            )

      ' This button is the widest of the three at 322 pixels. Together the buttons take 281 + 322
      ' + 294 = 897 pixels of the row, gaps included.
      mainViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
              New ViewCell With {
                .Control = _cfg.Fields.ExportProject_DIHKPIPerformanceByComplexitySummaryButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 322,
                .Padding = New Padding(0, 0, 10, 0)
                }
            )

      ' The last export button keeps the same 10-pixel right gap as the two before it.
      mainViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
              New ViewCell With {
                .Control = _cfg.Fields.ExportProject_DIHKPIPerformanceButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 294,
                .Padding = New Padding(0, 0, 10, 0)
                }
            )
      ' This cell has no control, so whatever width the library gives a default cell is left empty
      ' after the buttons.
      mainViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)


      'Add the filter
      mainViewSections.Add(New ViewSection)

      ' Section 1 holds three columns in this order: index 0 is the expanded filter, index 1 is
      ' the collapsed filter, and index 2 is the content. The Id constants mark each column for
      ' the library, and the expanded column starts at a fixed width of 215.
      mainViewSections(1).AddViewColumn(
          New ViewColumn With {
            .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .WidthSizeType = SizeType.Absolute,
            .Width = 215,
            .Padding = New Padding(5, 0, 0, 10)
            }
        )

      ' Heading row of the expanded filter: the label takes the space beside a 30-pixel collapse
      ' button.
      mainViewSections(1).ViewColumns(0).AddViewRow(
          New ViewRow With {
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
           }
        )


      ' This row sets no height, unlike its fixed-height neighbours, and gets the FILTER_PANEL Id.
      ' The panel that GetFilterPanel returns is placed inside it.
      mainViewSections(1).ViewColumns(0).AddViewRow(
           New ViewRow With {
             .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
             .ViewCells = New List(Of ViewCell) From {
              New ViewCell With {
                .Control = GetFilterPanel()
               }
             }
            }
         )

      ' The validation label gets its own fixed 22-pixel row just above the action buttons.
      mainViewSections(1).ViewColumns(0).AddViewRow(
             New ViewRow With {
               .HeightSizeType = SizeType.Absolute,
               .Height = 22,
               .ViewCells = New List(Of ViewCell) From {
                 New ViewCell With {
                   .Control = _cfg.Fields.Filter_ValidationLabel
                  }
               }
             }
            )

      ' Clear and Filter sit side by side, and a 10-pixel cell with no control between them keeps
      ' them apart.
      mainViewSections(1).ViewColumns(0).AddViewRow(
            New ViewRow With {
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
                }
             )
      'Add a section to collapse the filters
      mainViewSections(1).AddViewColumn(
        New ViewColumn With {
          .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
          .BackColor = MAINFORMSV.ApplicationColor,
          .ForeColor = MAINFORMSV.ForeColor,
          .Padding = New Padding(5, 0, 2, 10),
          .WidthSizeType = SizeType.Absolute,
          .Width = 0
         }
      )

      ' The collapsed column starts at width 0, so only the expanded filter is visible at first.
      ' The rows added here show only when that width changes.
      mainViewSections(1).ViewColumns(1).AddViewRow(
              New ViewRow With {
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
             }
          )


      ' The collapsed label's cell is 36 pixels wide and its row 100 pixels tall, giving a narrow,
      ' tall slot beside the expand button.
      mainViewSections(1).ViewColumns(1).AddViewRow(
                  New ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 100,
                    .ViewCells = New List(Of ViewCell) From {
                      New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 36
                       }
                    }
                  }
               )

      ' Added last, the content column takes index 2. It sets no width, unlike the two filter
      ' columns before it.
      mainViewSections(1).AddViewColumn(
        New ViewColumn With {
          .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
         }
      )

      ' --------------------------------------------------------------------------------------------------------------------------
      '                           ADD PANELS FOR EACH SUB TAB
      ' --------------------------------------------------------------------------------------------------------------------------
      _cfg.Fields.Tabs.AddTabToTabDock("Project_DIHKPIPerformanceSummary", Me.GetProject_DIHKPIPerformanceSummaryPanel())
      ' The three tab keys here must match the keys used anywhere else that selects or looks up
      ' these tabs, such as Initialise.
      _cfg.Fields.Tabs.AddTabToTabDock("Project_DIHKPIPerformanceByComplexitySummary", Me.GetProject_DIHKPIPerformanceByComplexitySummaryPanel())
      _cfg.Fields.Tabs.AddTabToTabDock("Project_DIHKPIPerformance", Me.GetProject_DIHKPIPerformancePanel())
      ' The TabDock is placed only after all three tabs have been registered. ViewColumns(2)
      ' relies on the expanded and collapsed filter columns having been added first.
      mainViewSections(1).ViewColumns(2).AddViewRow(
        New ViewRow With {
          .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {
              .Control = _cfg.Fields.Tabs.TabDock
             }
          }
        }
      )

      ' --------------------------------------------------------------------------------------------------------------------------
      '                           FINALLY, RETURN THE OVERARCHING LAYOUT
      ' --------------------------------------------------------------------------------------------------------------------------
      Return New LayoutPanel(mainViewSections) With {
        .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
       }

    End Function


    ''' <summary>
    ''' Builds the summary tab: one section filling the full height, with one padded column and one
    ''' row that holds only the summary grid.
    ''' </summary>
    Private Function GetProject_DIHKPIPerformanceSummaryPanel() As Panel

      'Create a list of sections in ViewSection and set to the ViewSections array
      Dim contentPanelViewList = New List(Of ViewSection)

      ' The section is sized by percent at 100, unlike the other two tab panels, which put a
      ' 39-pixel bar above their grid.
      contentPanelViewList.Add(
          New ViewSection With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100
          }
        )

      contentPanelViewList(0).AddViewColumn(
            New ViewColumn With {
              .WidthSizeType = SizeType.Percent,
              .Width = 100,
              .Padding = New Padding(10, 10, 10, 10)
             }
          )

      contentPanelViewList(0).ViewColumns(0).AddViewRow(
            New ViewRow With {
              .HeightSizeType = SizeType.Percent,
              .Height = 100
            }
          )

      ' The grid's 6-pixel bottom padding leaves a gap under it inside the 10-pixel column
      ' padding.
      contentPanelViewList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
              New ViewCell With {
                .Control = _cfg.Fields.Project_DIHKPIPerformanceSummaryGrid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
               }
             )

      ' With AutoScroll on and a minimum of 1489 by 200, the panel shows scroll bars instead of
      ' squeezing the grid when the visible area is smaller than that size.
      Return New Panel(contentPanelViewList) With {
        .AutoScrollMinSize = New Size(1489, 200),
        .AutoScroll = True
      }
    End Function

    ''' <summary>
    ''' Builds the by-complexity tab as two sections: a 39-pixel bar holding a status filter on the
    ''' right, and a grid section below that takes the remaining height.
    ''' </summary>
    Private Function GetProject_DIHKPIPerformanceByComplexitySummaryPanel() As Panel

      'Create a list of sections in ViewSection and set to the ViewSections array
      Dim contentPanelViewList = New List(Of ViewSection)

      contentPanelViewList.Add(
          New ViewSection With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 39
          }
        )

      contentPanelViewList.Add(
          New ViewSection With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100
          }
        )

      ' Column 0 of the bar takes the width left over and holds only a cell with no control, which
      ' pushes the 500-pixel filter column to the right edge.
      contentPanelViewList(0).AddViewColumn(
            New ViewColumn With {
              .WidthSizeType = SizeType.Percent,
              .Width = 100,
              .Padding = New Padding(10, 10, 10, 10)
             }
          )

      contentPanelViewList(0).ViewColumns(0).AddViewRow(
          New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
          }
      )

      contentPanelViewList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
              New ViewCell With {
                .WidthSizeType = SizeType.Percent,
                .Width = 100
                }
            )

      ' The fixed 500-pixel column holds a 180-pixel label followed by the combo box, which fills
      ' the rest of that column less its padding.
      contentPanelViewList(0).AddViewColumn(
            New ViewColumn With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 500,
              .Padding = New Padding(10, 10, 10, 10)
             }
         )

      contentPanelViewList(0).ViewColumns(1).AddViewRow(
            New ViewRow With {
              .HeightSizeType = SizeType.Absolute,
              .Height = 29
            }
      )


      ' This label and combo box are fields specific to this tab, so the filter here is separate
      ' from the one on the next tab.
      contentPanelViewList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
        New ViewCell With {
        .Control = _cfg.Fields.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 180,
        .Padding = New Padding(0, 0, 0, 6)
        }
        )

      contentPanelViewList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
        New ViewCell With {
        .Control = _cfg.Fields.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
        }
        )
      ' Section 1 has a single padded column whose one row gives the grid the full remaining
      ' height.
      contentPanelViewList(1).AddViewColumn(
    New ViewColumn With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
     }
  )

      contentPanelViewList(1).ViewColumns(0).AddViewRow(
          New ViewRow With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100
          }
      )

      contentPanelViewList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
              New ViewCell With {
                .Control = _cfg.Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
               }
            )

      ' The minimum height here is 229, 29 pixels more than the summary panel's minimum of 200,
      ' while the minimum width stays at 1489.
      Return New Panel(contentPanelViewList) With {
        .AutoScrollMinSize = New Size(1489, 229),
        .AutoScroll = True
      }
    End Function

    ''' <summary>
    ''' Builds the third tab with the same layout as the by-complexity panel: a 39-pixel bar, a
    ''' 500-pixel filter column on the right, and a full-height grid below. Only the grid and filter
    ''' controls differ.
    ''' </summary>
    Private Function GetProject_DIHKPIPerformancePanel() As Panel

      'Create a list of sections in ViewSection and set to the ViewSections array
      Dim contentPanelViewList = New List(Of ViewSection)


      ' The section order is the same as in the by-complexity panel, so indices 0 and 1 mean the
      ' bar and the grid here too.
      contentPanelViewList.Add(
          New ViewSection With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 39
          }
        )

      contentPanelViewList.Add(
          New ViewSection With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100
          }
        )

      contentPanelViewList(0).AddViewColumn(
            New ViewColumn With {
              .WidthSizeType = SizeType.Percent,
              .Width = 100,
              .Padding = New Padding(10, 10, 10, 10)
             }
          )

      contentPanelViewList(0).ViewColumns(0).AddViewRow(
          New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 29
          }
      )
      contentPanelViewList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
              New ViewCell With {
                .WidthSizeType = SizeType.Percent,
                .Width = 100
                }
            )

      contentPanelViewList(0).AddViewColumn(
            New ViewColumn With {
            .WidthSizeType = SizeType.Absolute,
            .Width = 500,
              .Padding = New Padding(10, 10, 10, 10)
             }
         )

      contentPanelViewList(0).ViewColumns(1).AddViewRow(
            New ViewRow With {
              .HeightSizeType = SizeType.Absolute,
              .Height = 29
            }
      )


      ' These are the third tab's own label and combo box, separate from the same-looking pair on
      ' the by-complexity tab.
      contentPanelViewList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
        New ViewCell With {
        .Control = _cfg.Fields.Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 180,
        .Padding = New Padding(0, 0, 0, 6)
        }
        )

      contentPanelViewList(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
        New ViewCell With {
        .Control = _cfg.Fields.Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
        }
        )
      contentPanelViewList(1).AddViewColumn(
    New ViewColumn With {
      .WidthSizeType = SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(10, 10, 10, 10)
     }
  )

      contentPanelViewList(1).ViewColumns(0).AddViewRow(
          New ViewRow With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100
          }
      )

      ' Only this grid is placed in the lower section, and the 1489 by 229 minimum below makes it
      ' scroll rather than shrink.
      contentPanelViewList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
              New ViewCell With {
                .Control = _cfg.Fields.Project_DIHKPIPerformanceGrid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
               }
            )

      Return New Panel(contentPanelViewList) With {
        .AutoScrollMinSize = New Size(1489, 229),
        .AutoScroll = True
      }
    End Function


    ''' <summary>
    ''' Builds the stacked filter list in one column. Each filter follows a fixed pattern: a
    ''' 23-pixel label row, a 29-pixel control row, and a 12-pixel spacer.
    ''' </summary>
    Private Function GetFilterPanel() As Panel

      'Create a list of sections in ViewSection and set to the ViewSections array
      Dim filterPanelViewList = New List(Of ViewSection)
      'Filter Panel
      filterPanelViewList.Add(
          New ViewSection With {
            .Padding = New Padding(0, 20, 0, 0)
          }
        )
      ' The 5-pixel right padding keeps the filter controls off the edge of the 215-pixel expanded
      ' column.
      filterPanelViewList(0).AddViewColumn(
            New ViewColumn With {
              .Padding = New Padding(0, 0, 5, 0)
             }
          )

      ' The date-from label opens the first block. Each block is 23 + 29 + 12 = 64 pixels, so the
      ' five blocks take 320.
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
          New ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 23,
            .ViewCells = New List(Of ViewCell) From {
             New ViewCell With {
               .Control = _cfg.Fields.DateFromFilterDatePicker_Label
              }
            }
           }
        )

      filterPanelViewList(0).ViewColumns(0).AddViewRow(
               New ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 29,
                 .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With {
                       .Control = _cfg.Fields.DateFromFilterDatePicker
                      }
                 }
                        }
                     )
      ' The 12-pixel rows hold no cells and exist only as vertical gaps between filter blocks.
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
          New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
              }
            )

      filterPanelViewList(0).ViewColumns(0).AddViewRow(
               New ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 23,
                 .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With {
                       .Control = _cfg.Fields.DateToFilterDatePicker_Label
                      }
                 }
                        }
                     )
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
               New ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 29,
                 .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With {
                       .Control = _cfg.Fields.DateToFilterDatePicker
                      }
                 }
                        }
                     )
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
          New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
              }
            )
      ' The blocks appear in this order: date from, date to, project complexity, office/service
      ' line, office, and workflow type.
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
               New ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 23,
                 .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With {
                       .Control = _cfg.Fields.ProjectComplexityIDFilterComboBox_Label
                      }
                 }
                        }
                     )
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
               New ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 29,
                 .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With {
                       .Control = _cfg.Fields.ProjectComplexityIDFilterComboBox
                      }
                 }
                        }
                     )
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
          New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
              }
            )

      filterPanelViewList(0).ViewColumns(0).AddViewRow(
               New ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 23,
                 .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With {
                       .Control = _cfg.Fields.OfficeID_ServiceLineIDFilterComboBox_Label
                      }
                 }
                        }
                )
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
         New ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 29,
                 .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With {
                       .Control = _cfg.Fields.OfficeID_ServiceLineIDFilterComboBox
                      }
                 }
                        }
             )
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
          New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
              }
            )

      filterPanelViewList(0).ViewColumns(0).AddViewRow(
               New ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 23,
                 .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With {
                       .Control = _cfg.Fields.OfficeIDFilterComboBox_Label
                      }
                 }
                        }
                )
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
         New ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 29,
                 .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With {
                       .Control = _cfg.Fields.OfficeIDFilterComboBox
                      }
                 }
                        }
             )
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
          New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
              }
            )


      filterPanelViewList(0).ViewColumns(0).AddViewRow(
           New ViewRow With {
             .HeightSizeType = SizeType.Absolute,
             .Height = 23,
             .ViewCells = New List(Of ViewCell) From {
                 New ViewCell With {
                   .Control = _cfg.Fields.WorkflowTypeIDFilterComboBox_Label
                  }
             }
                    }
            )

      filterPanelViewList(0).ViewColumns(0).AddViewRow(
         New ViewRow With {
                 .HeightSizeType = SizeType.Absolute,
                 .Height = 29,
                 .ViewCells = New List(Of ViewCell) From {
                     New ViewCell With {
                       .Control = _cfg.Fields.WorkflowTypeIDFilterComboBox
                      }
                 }
                        }
            )
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
          New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
              }
            )

      ' The checkbox row breaks the label-above-control pattern: the label and the 13-pixel
      ' checkbox share one 29-pixel row.
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
          New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                      .Control = _cfg.Fields.HasNoParentProjectFilterCheckBox_Label
                     },
                    New ViewCell With {
                      .Control = _cfg.Fields.HasNoParentProjectFilterCheckBox,
                      .WidthSizeType = SizeType.Absolute,
                      .Width = 13
                     }
                }
              }
            )
      ' The checkbox row and this spacer add 41 pixels, bringing the fixed rows to 361, or 381
      ' with the section's 20-pixel top padding.
      filterPanelViewList(0).ViewColumns(0).AddViewRow(
          New ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
              }
            )

      ' This final row is added with AddRow and no settings, after all the fixed-height rows above
      ' it.
      filterPanelViewList(0).ViewColumns(0).AddRow()

      ' The second argument is passed as 430, above the 381 pixels that the fixed rows and top
      ' padding add up to.
      Return New Panel(filterPanelViewList, 430)
    End Function

#End Region
  End Class

End Namespace
