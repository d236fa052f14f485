Imports RalnoRo.WinForms.Layout.Views

Namespace TeamLeaveBlackout.Editor

  ''' <summary>
  ''' Lays out the editor as a fixed-height header with title and subtitle, followed by a content
  ''' area that holds the fields and the Delete/Cancel/Save footer. Every control comes from
  ''' Configuration.Fields; this class only positions them.
  ''' </summary>
  Public Class View

    ''' <summary>
    ''' The configuration supplies every control placed here, except the separator. The view keeps
    ''' no other state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only the configuration is stored here; building the layout is left to CreateScreen.
    ''' </summary>
    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Each call builds a new layout tree around the same field controls.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

      Dim mySections As New List(Of ViewSection) From {
          New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
      }
      ' The header holds the title and subtitle rows (32 each) plus 10 padding above and below.
      mySections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      mySections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      mySections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      ' The content section gets no explicit size. Its one column carries the CONTENT_PANEL id and
      ' holds a single row, which contains the main panel.
      mySections.Add(New ViewSection())
      mySections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
      ' The cell has 5 padding on the left and right, so the fields and the footer are inset from
      ' the edges of the content column.
      mySections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
          New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
      }})

      Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(mySections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds two fixed sections: 78 for the date fields and 55 for the footer, a total of 133.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

      Dim mySections As New List(Of ViewSection)
      ' 2 field rows of 29 plus 10 top and 10 bottom padding.
      mySections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 78})
      ' Each field row puts a label in a fixed 110 cell and lets the date picker take the rest of
      ' the width at 100 percent. Every cell has 6 bottom padding inside its 29 row.
      mySections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      mySections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FromDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FromDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      mySections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ToDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ToDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' The footer is the 5 separator row plus the 40 button row plus 10 bottom padding.
      mySections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
      ' The footer column has 5 padding on each side and 10 at the bottom. The 10 is included in
      ' the 55 height of the section.
      mySections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
      mySections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
      ' The separator is created on each call rather than taken from Fields, so each layout tree
      ' gets its own separator.
      mySections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})
      mySections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
      ' Delete stays at the left in a fixed 100 cell, with 10 right padding. The 10 top padding
      ' sets the buttons down inside the 40 row.
      mySections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
      ' The empty cell pushes the remaining buttons to the right.
      mySections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
      mySections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
      ' Save is the last cell and has no right padding. Cancel has 10 right padding, which is the
      ' gap between the two.
      mySections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

      Return New RalnoRo.WinForms.Layout.Panels.Panel(mySections)

    End Function

  End Class

End Namespace
