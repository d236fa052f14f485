Option Strict On

Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace Login_TwoFactorValidate.Editor

  ''' <summary>
  ''' Lays out the access code dialog: a header with title and subtitle, where the code comes from,
  ''' the code and whether to trust this device, and the Close / Verify footer.
  ''' </summary>
  Public Class View

    ''' <summary>
    ''' Configuration whose Fields supplies every control placed here. The view itself creates only
    ''' layout objects and one separator.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Stacks two sections: a fixed 88-high header, and a content section that holds the panel from
    ''' GetMainPanel. The returned LayoutPanel carries the SCREEN_PANEL Id.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

      Dim mySections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
        }

      ' The header column takes its colours from MAINFORMSV, and its 10 padding on every side
      ' surrounds the title and subtitle rows.
      mySections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                   .BackColor = MAINFORMSV.ApplicationColor,
                                                   .ForeColor = MAINFORMSV.ForeColor,
                                                   .Padding = New Padding(10, 10, 10, 10)})

      ' Title row, 32 high, with the label spanning the full width.
      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      mySections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      ' Subtitle row, also 32 high. AddViewRow appends, so ViewRows(1) on the next line refers to
      ' this row.
      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      mySections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      ' The content section gets no size settings here, so its height is left to the layout's
      ' defaults.
      mySections.Add(New ViewSection())
      mySections(1).AddViewColumn(New ViewColumn With {
                                  .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                                  })
      ' One row holds the whole main panel, with 5 padding on the left and right.
      mySections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                                              New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                                              }
                                            })

      Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(mySections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Two fixed sections, the 107-high fields section and the 55-high footer, so the panel is 162
    ''' high in all.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
      ' Three 29-high rows plus 10 top and 10 bottom padding.
      Dim mySections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 107}
        }

      ' This 10 padding supplies the top and bottom padding counted in the 107.
      mySections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(10, 10, 10, 10)})

      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' Each cell has 6 bottom padding, so a 29-high row leaves 23 for the control. That matches
      ' the 23 height of the code box and checkbox in Fields.
      mySections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InformationLabel, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      mySections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AccessCodeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AccessCodeTextBox, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})

      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' The checkbox cell is only 30 wide because the box's caption sits in the label cell beside
      ' it.
      mySections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsTrustDeviceCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsTrustDeviceCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 30, .Padding = New Padding(0, 0, 0, 6)})

      ' The footer: 5 separator row plus 40 button row plus 10 bottom padding.
      mySections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
      ' The 10 bottom padding is the last part of the footer's 55 total.
      mySections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

      ' A thin row holding a separator between the fields and the buttons.
      mySections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
             .HeightSizeType = SizeType.Absolute,
             .Height = 5
           })

      mySections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                          .Control = New RalnoRo.WinForms.Controls.Separators.Separator
                                                          })

      mySections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
             .HeightSizeType = SizeType.Absolute,
             .Height = 40
           })

      ' An empty first cell with no width set comes before the buttons, so Close and then Verify
      ' follow it.
      mySections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

      ' The 10 right padding keeps a gap before Verify. The 10 top padding leaves 30 of the
      ' 40-high row for the 29-high button.
      mySections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})

      ' Verify is the last cell, so it ends the row.
      mySections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

      ' CreateScreen places the returned panel in its content section.
      Return New RalnoRo.WinForms.Layout.Panels.Panel(mySections)

    End Function

  End Class

End Namespace
