' Builds the layout for the help text editor screen from controls already held in the
' configuration's Fields object; the only control it creates itself is one separator. CreateScreen
' stacks an 88-high header section, holding the title and subtitle labels, over a content section
' whose single cell holds the panel from GetMainPanel. GetMainPanel lays out a 600-wide form of
' label and input rows, then a footer with a separator and the Delete, Cancel and Save buttons.
' Each row and cell is reached by its position in a list, so the order of the AddViewRow and
' ViewCells.Add calls fixes every index used afterward.
Namespace HelpText.Editor
Public Class View
  ''' <summary>
  ''' Supplies every field control placed on the screen; it is set once in the constructor and read
  ''' by both layout methods.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Builds a new layout tree on each call. The header and content columns carry the HEADER_PANEL
  ''' and CONTENT_PANEL ids, and the returned panel carries SCREEN_PANEL.
  ''' </summary>
  Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

    Dim vsl As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

    ' A height of 88 leaves room for two 32-high rows plus the column's 10 top and 10 bottom
    ' padding: 32 + 32 + 20 = 84.
    vsl.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
    vsl(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
    vsl(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
    vsl(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
    vsl(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
    vsl(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

    ' No size is set on this second section, unlike the fixed-height header above it.
    vsl.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)

    vsl(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
    ' This row gets its cell list in the initializer instead of through ViewCells.Add.
    ' GetMainPanel runs here, so the whole form is built as part of this call.
    vsl(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
      New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel, .Padding = New Padding(5, 0, 5, 0)}}})

    Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(vsl) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

  End Function

  ''' <summary>
  ''' Builds two fixed-height sections: the form fields, then the footer with the action buttons.
  ''' </summary>
  Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

    Dim vsl As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

    ' 494 is the seven row heights plus the column padding: 29 + 300 + 29 + 29 + 29 + 29 + 29 =
    ' 474, plus 10 top and 10 bottom gives 494. Changing a row height means changing this total
    ' too.
    vsl.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 494})
    vsl(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})

    vsl(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    ' Label cells are 80 wide and the input takes the rest of the row at 100 percent. The same
    ' pattern repeats for each labelled field below.
    vsl(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ColumnNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
    vsl(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ColumnNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

    ' This taller 300 row gives the help text box more room than the 29-high single-line rows.
    vsl(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 300})
    vsl(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HelpTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
    vsl(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HelpTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

    vsl(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    ' The empty percent cell fills the left side, so the keyword button sits against the right
    ' edge under the help text box.
    vsl(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})
    vsl(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_AddDBCaptionKeywordButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})

    vsl(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    vsl(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FileRefFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
    vsl(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FileRefFullNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

    vsl(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    ' The empty 74-wide spacer plus the first button's 6 left padding starts the buttons at 80.
    ' That lines them up with the input boxes beside the 80-wide labels.
    vsl(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 74})
    vsl(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_SelectFileButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})
    vsl(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_ClearFileButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})
    vsl(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_ViewFileRefIDButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})
    ' The trailing percent cell takes the leftover width, so the three buttons stay packed to the
    ' left.
    vsl(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

    ' Row indexes 5 and 6 depend on the five AddViewRow calls before them; inserting a row above
    ' shifts every later index.
    vsl(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    vsl(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.VideoURLTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
    vsl(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.VideoURLTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

    vsl(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
    vsl(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
    vsl(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

    ' A footer height of 55 matches its rows plus padding: 5 + 40 + 10 bottom padding.
    vsl.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
    vsl(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

    vsl(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
    ' This separator is created here instead of being taken from the configuration.
    vsl(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})

    vsl(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
    ' An empty leading cell with no width set comes before the Delete, Cancel and Save buttons.
    vsl(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
    vsl(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
    vsl(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
    ' Save has no right padding, unlike Delete and Cancel, whose 10 right padding spaces the
    ' buttons apart.
    vsl(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

    Return New RalnoRo.WinForms.Layout.Panels.Panel(vsl)

  End Function

End Class
End Namespace
