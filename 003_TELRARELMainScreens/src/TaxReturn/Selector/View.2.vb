' Builds the WinForms layout tree for a selector screen: a fixed-height header holding title and
' subtitle labels, over a content section that wraps a nested panel with a search box, a grid and
' Clear/Cancel buttons. CreateScreen assembles the outer sections and calls GetMainPanel for the
' inner content. Both place controls taken from the Configuration held in _cfg, so its Fields must
' already hold those controls before CreateScreen runs. Sections, columns and rows are added and
' then reached by position, so each Item(n), ViewColumns(n) and ViewRows(n) lookup depends on the
' order of the Add calls before it.
Namespace TaxReturn.Selector
Public Class View

  ''' <summary>
  ''' Supplies the prebuilt controls placed in the cells; the view itself creates only the separator
  ''' and the empty cell in the button row.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Returns the whole screen as a LayoutPanel tagged SCREEN_PANEL. Its first section is the header
  ''' and its second holds the panel from GetMainPanel.
  ''' </summary>
  Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    'set the screens layout view
    Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
    ' The header is fixed at 88 pixels. That fits the two 32-pixel rows (64) plus the column's
    ' 10-pixel top and bottom padding (84), leaving 4 pixels spare.
    sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})
    With sections
      'this is the header panel. it consists of the title and subtitle labels.
      .Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
      ' The first row added becomes ViewRows(0), so the title cell must go into it before the next
      ' AddViewRow call creates ViewRows(1) for the subtitle.
      .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
      .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
      .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      'new section -- this is the content panel
      .Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
      ' Unlike the header, this section is given no explicit height settings.
      .Item(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
      'row #1 -- this is the main content panel
      .Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {
                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                    New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                }
            })
    End With

    Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
  End Function

  Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
    Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
    ' 299 is the sum of the two rows, 29 + 250 = 279, plus the column's 10-pixel top and bottom
    ' padding.
    sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 299})
    With sections
      'section 1
      .Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
      .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      ' The label cell has a fixed width of 50, and the text box beside it gets the 100 percent
      ' share.
      .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SearchTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 50, .Padding = New Padding(0, 0, 0, 6)})
      .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.SearchTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 250})
      .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      'section 2
      'this is the section to house the main buttons
      .Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
      ' The section height of 55 is the separator row (5) plus the button row (40) plus this
      ' column's 10-pixel bottom padding.
      .Item(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
      .Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
      .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator()})
      .Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
      ' This cell holds no control and has no size settings, so it fills the space ahead of the
      ' two fixed-width buttons.
      .Item(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
      .Item(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainClearButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
      .Item(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
    End With

    ' Returns a plain Panel with no Id, unlike the outer LayoutPanel.
    Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
  End Function

End Class
End Namespace
