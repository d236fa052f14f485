' Builds the editor screen as nested layout descriptions. CreateScreen stacks a fixed-height
' header holding the title and subtitle labels above a content section whose single cell is the
' panel from GetMainPanel. That panel lays out five label-and-input rows for the fragment's
' fields, then a separator and the Cancel and Save buttons. Every control comes from the Fields of
' the Configuration given to the constructor.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Enums
Imports Telerik.WinControls.UI

Namespace DBFragmentField.Editor
Public Class View
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)

        _cfg = config
    End Sub


    ''' <summary>
    ''' Returns the top-level screen panel, with section 0 as the header and section 1 as the
    ''' content. Each section is reached by index right after it is added, so the order of the Add
    ''' calls decides which With block configures which section.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim sections = New List(Of ViewSection)
        ' The height of 88 fits the header's two 32-high rows plus its 10-pixel top and bottom
        ' padding: 32 + 32 + 20 = 84.
        sections.Add(New ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 88})
        With sections(0)
            .AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            With .ViewColumns(0)
                ' Rows are reached as ViewRows(0) and ViewRows(1) in the order AddViewRow is
                ' called, so inserting a row means renumbering the later indices.
                .AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
                .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

                .AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
                .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})
            End With
        End With

        ' No height is set here, unlike the header's absolute 88.
        sections.Add(New ViewSection())
        With sections(1)
            .AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            With .ViewColumns(0)
                .AddViewRow(New ViewRow() With {
                                .ViewCells = New List(Of ViewCell) From {
                                    New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                                }})
            End With
        End With

        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the form body and button bar that fill CreateScreen's content cell. Both parts use
    ''' the same index-by-insertion-order pattern, so each ViewRows(n) must match the nth AddViewRow
    ''' in its column.
    ''' </summary>
    Private Function GetMainPanel() As Panel
        Dim sections = New List(Of ViewSection)
        ' 368 is the sum of the rows below plus the column's vertical padding: four rows of 29 and
        ' one of 232, plus 10 + 10, gives 116 + 232 + 20 = 368. Changing a row height breaks that
        ' exact sum.
        sections.Add(New ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 368})
        With sections(0)
            ' Each row pairs a label in a fixed 150-wide cell with its input at Percent 100 inside
            ' this 800-wide column. The 6-pixel bottom padding on every cell spaces the rows
            ' apart.
            .AddViewColumn(New ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 800, .Padding = New Padding(10, 10, 10, 10)})
            With .ViewColumns(0)
                .AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.WorkSheetNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.WorkSheetNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FragmentFieldFullNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FragmentFieldFullNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                .AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ScreenControlIDComboBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ScreenControlIDComboBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                ' The business logic text box gets a row height of 232, where each of the other
                ' rows gets 29.
                .AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 232})
                .ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BusinessLogicTextTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BusinessLogicTextTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


                .AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsCompleteCheckBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
                .ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsCompleteCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            End With
        End With

        ' Button section
        sections.Add(New ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 55})
        ' 55 is the separator row's 5 plus the button row's 40 plus the column's 10-pixel bottom
        ' padding.
        With sections(1)
            .AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            With .ViewColumns(0)

                .AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 5})
                .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})

                .AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40})
                ' An empty cell comes ahead of Cancel and Save, which each take a fixed width of
                ' 100. The top padding of 10 on both buttons offsets them from the top of their
                ' 40-high row.
                .ViewRows(1).ViewCells.Add(New ViewCell())
                .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
                .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
            End With
        End With
        Return New Panel(sections)
    End Function
End Class
End Namespace
