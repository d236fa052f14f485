' Builds the gift part of a tax return editor as a nested layout tree: sections hold columns,
' columns hold rows, and rows hold cells that each host one control. CreateScreen assembles the
' outer screen, with a fixed header carrying title and subtitle labels above a content area, and
' calls GetMainPanel to fill that content area. GetMainPanel stacks three yes/no combo boxes,
' three grids each topped by an add button, and a bottom bar with Cancel and Save. Apart from one
' separator, every control comes from the configuration's Fields, so those must be ready before
' CreateScreen is called.
Namespace TaxReturn_Gift.Editor

  Public Class View

    ''' <summary>
    ''' Set once in the constructor and read by both builder methods each time a layout is
    ''' assembled.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only stores the configuration; no layout is built here, so Fields are read later, when
    ''' CreateScreen runs.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

      _cfg = config

    End Sub

#Region " Screen Creation "

    ''' <summary>
    ''' Returns a LayoutPanel with the SCREEN_PANEL id, made of a HEADER_PANEL section and a
    ''' CONTENT_PANEL section. Each call builds new layout objects and calls GetMainPanel again, but
    ''' places the same control instances taken from _cfg.Fields.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

      'SCREEN PANEL
      'summary
      Dim lSections_ScreenPanel As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

      '#Section 0
      lSections_ScreenPanel.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88})

      '#Column 0
      lSections_ScreenPanel(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

      '#row 0
      lSections_ScreenPanel(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      ' Rows are reached by index right after AddViewRow, so the index must follow the order of
      ' the AddViewRow calls. The header's height adds up: two 32-pixel rows plus 10 pixels of top
      ' and bottom padding give 32+32+10+10 = 84, which fits the 88-pixel section.
      lSections_ScreenPanel(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      '#row 1
      lSections_ScreenPanel(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      ' The subtitle sits in row 1 and the title in row 0, so swapping the two AddViewRow calls
      ' would also swap which index each label lands in.
      lSections_ScreenPanel(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      'CONTENT AREA
      '#Section 1
      lSections_ScreenPanel.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)

      '#Column 0
      lSections_ScreenPanel(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

      '#row 0
      lSections_ScreenPanel(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})


      'Return
      Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(lSections_ScreenPanel) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

#End Region

    ''' <summary>
    ''' Builds five fixed-height sections: 107 + 249 + 249 + 249 + 55 = 909 pixels in total.
    ''' Sections 0 to 3 are all added before any of them is indexed, and section 4 is added just
    ''' before its first use, so every lSections_Main(n) call refers to a section that already
    ''' exists.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

      Dim lSections_Main As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

      '#Section 0
      lSections_Main.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 107})

      '#Section 1
      lSections_Main.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 249})

      '#Section 2
      lSections_Main.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 249})

      '#Section 3
      lSections_Main.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 249})

      '***************************************** SECTION 0 ******************************************************************

      '#Column0
      lSections_Main(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 350, .Padding = New Padding(10, 10, 10, 10)})

      '#row 0
      lSections_Main(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' Each question row pairs a 250-pixel label with a combo box set to 100 percent. In the
      ' 350-pixel column with 10 pixels of padding on each side, that leaves 350 - 20 - 250 = 80
      ' pixels for the combo box. The section's 107 pixels equal three 29-pixel rows plus the 20
      ' pixels of padding: 87 + 20 = 107.
      lSections_Main(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReceivedGiftYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(0, 0, 0, 6)})
      lSections_Main(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReceivedGiftYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      'row 1
      lSections_Main(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' Same label and combo layout as row 0, for the corporate gift question.
      lSections_Main(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReceivedCorporateGiftYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(0, 0, 0, 6)})
      lSections_Main(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReceivedCorporateGiftYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      'row 2
      lSections_Main(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' Third and last question row. A fourth row would need about 29 more pixels in the section's
      ' height of 107.
      lSections_Main(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.GivenGiftYNAnswerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 250, .Padding = New Padding(0, 0, 0, 6)})
      lSections_Main(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.GivenGiftYNAnswerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      '#Column 1
      lSections_Main(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 650, .Padding = New Padding(10, 10, 10, 10)})

      '#row 0
      lSections_Main(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
      ' Column 1 holds a single cell with no control. Its 650 pixels plus column 0's 350 give
      ' 1000, the same width used by the column in each of the sections below.
      lSections_Main(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

      '***************************************** SECTION 1 ******************************************************************

      '#Column0
      lSections_Main(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 1000, .Padding = New Padding(10, 10, 10, 10)})

      '#row 0
      lSections_Main(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' A 232-pixel button followed by an empty cell that takes 100 percent of the rest of the
      ' row, which keeps the button at its fixed width on the left. The section's 249 pixels equal
      ' the 29-pixel button row, the 200-pixel grid row, and 20 pixels of padding.
      lSections_Main(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_AddTaxGift_FromPersonButton, .WidthSizeType = SizeType.Absolute, .Width = 232, .Padding = New Padding(0, 0, 0, 6)})
      lSections_Main(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})
      ' Row 1 exists only once this AddViewRow runs, so the grid must be added after it.
      lSections_Main(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 200})
      ' The grid spans the full 1000-pixel column, less the padding.
      lSections_Main(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.TaxGift_FromPersonGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


      '***************************************** SECTION 2 ******************************************************************

      '#Column0
      lSections_Main(2).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 1000, .Padding = New Padding(10, 10, 10, 10)})


      '#row 0
      lSections_Main(2).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' Same button, filler and grid pattern as section 1, bound to the corporate button and grid.
      lSections_Main(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_AddTaxGift_FromCorpButton, .WidthSizeType = SizeType.Absolute, .Width = 232, .Padding = New Padding(0, 0, 0, 6)})
      lSections_Main(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})
      lSections_Main(2).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 200})
      ' Corporate grid in the 200-pixel row, matching section 1's grid height.
      lSections_Main(2).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.TaxGift_FromCorpGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


      '***************************************** SECTION 3 ******************************************************************

      '#Column0
      lSections_Main(3).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 1000, .Padding = New Padding(10, 10, 10, 10)})


      '#row 0
      lSections_Main(3).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' Third repeat of the pattern, for gifts to a person, again sized 29 + 200 + 20 = 249.
      lSections_Main(3).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Main_AddTaxGift_ToPersonButton, .WidthSizeType = SizeType.Absolute, .Width = 232, .Padding = New Padding(0, 0, 0, 6)})
      lSections_Main(3).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})
      lSections_Main(3).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 200})
      ' Last grid; the button bar section that follows is appended to the list after this point.
      lSections_Main(3).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.TaxGift_ToPersonGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      '***************************************** SECTION 4 Buttons ******************************************************************

      '#Section 4
      lSections_Main.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})

      '#Column
      lSections_Main(4).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})

      '#row
      lSections_Main(4).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})

      '#row 0
      lSections_Main(4).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})

      '#row1
      lSections_Main(4).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})

      ' An empty cell with no size set comes before the two buttons, so Cancel and Save take the
      ' second and third positions in the row, with Cancel before Save. The section's 55 pixels
      ' equal the 5-pixel separator row, the 40-pixel button row, and the column's 10 pixels of
      ' bottom padding: 5 + 40 + 10 = 55.
      lSections_Main(4).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
      ' Only Cancel has 10 pixels of right padding, which forms the gap between the two 100-pixel
      ' buttons; both buttons get 10 pixels of top padding inside the 40-pixel row.
      lSections_Main(4).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
      ' Save is added last, so it is the rightmost cell in the row.
      lSections_Main(4).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

      'DONE
      Return New RalnoRo.WinForms.Layout.Panels.Panel(lSections_Main)

    End Function

  End Class

End Namespace
