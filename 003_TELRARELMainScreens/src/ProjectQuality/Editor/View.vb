' Builds the layout of a quality assessment editor screen out of sections, columns, rows and cells
' from the RalnoRo layout library, placing controls that already exist in the configuration's
' Fields. The constructor stores the configuration, and CreateScreen then builds an 88-high
' coloured header with a title and subtitle above a content section. GetMainPanel fills that
' content section with two fixed-width form columns and a footer holding Cancel and Save. Every
' cell added after a row is created is found by position (ViewColumns(i).ViewRows(j)), so
' sections, columns and rows must be added in the order shown or later lines will address the
' wrong element.
Option Strict On

Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace ProjectQuality.Editor

  Public Class View

    ''' <summary>
    ''' Supplies every form control placed on the screen; this class only creates the separator and
    ''' the layout objects.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Returns the outer layout tagged SCREEN_PANEL, with the header as section 0 and the content
    ''' as section 1.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

      ' The header height is fixed at 88: two 32-high rows take 64, and the header column's
      ' padding of 10 top and 10 bottom brings the total to 84, which leaves 4 to spare.
      Dim mySections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
        }

      ' The header column takes its colours from MAINFORMSV, so the header follows whatever values
      ' that exposes when the screen is built.
      mySections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                   .BackColor = MAINFORMSV.ApplicationColor,
                                                   .ForeColor = MAINFORMSV.ForeColor,
                                                   .Padding = New Padding(10, 10, 10, 10)})

      ' The row is added first and then read back as ViewRows(0), so this call must come before
      ' any cell is added to it.
      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      mySections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      ' This second row becomes ViewRows(1), so it must be added after the title row.
      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      mySections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      ' No height type or height is set here, so the content section's sizing is left to the
      ' library's defaults rather than fixed like the header.
      mySections.Add(New ViewSection())
      mySections(1).AddViewColumn(New ViewColumn With {
                                  .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                                  })
      ' The row is built with its single cell already in place, so no index lookup is needed. The
      ' cell pads the main panel by 5 on the left and right only.
      mySections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                                              New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                                              }
                                            })

      Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(mySections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds section 0 as two side-by-side form columns and section 1 as a footer. Every row has
    ''' label cells 165 wide, so labels line up across both columns.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
      ' 467 is the height of the tallest column. In the left column, three 29 rows plus three 120
      ' rows give 87 + 360 = 447, and its 10 top and 10 bottom padding bring that to 467. The
      ' right column also gives 360 + 3×29 = 447, plus 20 = 467.
      Dim mySections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 467}
        }

      ' The left column is 600 wide with 10 padding on each side.
      mySections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})

      ' In each 29-high field row, the cells' bottom padding of 6 leaves 23 for the label and its
      ' text box.
      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      mySections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProjectComplexityNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ProjectComplexityNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      mySections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TeamRoleNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TeamRoleNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      mySections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TeamMemberUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TeamMemberUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' The rating rows are 120 high so the description box beside each small combo box can hold
      ' several lines. The three rating rows repeat one pattern: a label 165 wide, a combo box 50
      ' wide, an empty 10-wide gap, and a description box. The fixed cells take 165 + 50 + 10 =
      ' 225 of the row.
      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 120})
      mySections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.WorkQualityRatingIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.WorkQualityRatingIDComboBox, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(0, 0, 0, 6)})
      ' This cell has no control; its fixed width of 10 only separates the combo box from the
      ' description box.
      mySections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10})
      mySections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.WorkQualityDescTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' This row becomes ViewRows(4), so it must follow the work-quality row for the index on the
      ' next lines to hold.
      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 120})
      mySections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PaperQualityRatingIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PaperQualityRatingIDComboBox, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10})
      mySections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.PaperQualityDescTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' This is the last left-column row, ViewRows(5); it uses the same four-cell pattern.
      mySections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 120})
      mySections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CommsQualityRatingIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CommsQualityRatingIDComboBox, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10})
      mySections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CommsQualityDescTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' The second column is 550 wide and is added after the left column's rows are filled, so its
      ' rows are reached through ViewColumns(1).
      mySections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 550, .Padding = New Padding(10, 10, 10, 10)})

      ' The notes row takes 360 of the column's 447 inner height, and the three 29-high rows below
      ' fill the remaining 87.
      mySections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 360})
      mySections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AssessmentNotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.AssessmentNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mySections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      mySections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.QualityTeamRoleNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.QualityTeamRoleNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' The completed-by and completed-date rows follow the notes and role rows, so they become
      ' ViewRows(2) and ViewRows(3).
      mySections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      mySections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CompletedUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CompletedUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      mySections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      mySections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CompletedDateTimeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
      mySections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CompletedDateTimeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' The footer is 55 high: a 5-high separator row plus a 40-high button row make 45, and the
      ' column's bottom padding of 10 brings that to 55.
      mySections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
      ' The footer column pads 5 on the left and right, the same as the cell holding this panel,
      ' and 10 at the bottom.
      mySections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

      ' The thin row holds only the separator line between the form and the buttons.
      mySections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
             .HeightSizeType = SizeType.Absolute,
             .Height = 5
           })

      ' The separator is the only control this view creates itself; it has no size set, so it
      ' takes whatever the library gives a cell with no width.
      mySections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {
                                                          .Control = New RalnoRo.WinForms.Controls.Separators.Separator
                                                          })

      mySections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
             .HeightSizeType = SizeType.Absolute,
             .Height = 40
           })

      ' This cell has no control and no width, so it sits ahead of the two fixed 100-wide buttons
      ' in the row's cell order.
      mySections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

      ' Cancel has 10 padding on its right, which keeps it apart from Save; Save has no right
      ' padding.
      mySections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})

      ' Save is the last cell in the row, so it sits after Cancel.
      mySections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

      ' The panel is returned without an Id, unlike the header, content and screen layouts;
      ' CreateScreen is its only caller shown.
      Return New RalnoRo.WinForms.Layout.Panels.Panel(mySections)

    End Function

  End Class

End Namespace
