' Builds the layout for an editor screen from controls that a Configuration object exposes through
' its Fields. CreateScreen stacks a fixed-height header over a content section, and that content
' section's only cell holds the panel that GetMainPanel builds. GetMainPanel arranges the editing
' controls in two fixed-width columns of label-and-control rows. Below them it adds a footer with
' a separator and the Delete, Cancel and Save buttons. The class creates no editing controls of
' its own and only places the ones the configuration supplies.
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace TaxReturnTypeCaption.Editor
Public Class View
    ''' <summary>
    ''' Set once in the constructor and read on every build; all labels, inputs and buttons placed
    ''' on the screen come from its Fields.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The config is stored without checks, so a Nothing argument only fails later, when
    ''' CreateScreen dereferences _cfg.Fields.
    ''' </summary>
    Public Sub New(config As Configuration)
        Me._cfg = config
    End Sub

    ''' <summary>
    ''' Produces the whole screen as a LayoutPanel with a header section and a content section,
    ''' calling GetMainPanel to fill the content section.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim sections As New List(Of ViewSection)
        ' The two 32-pixel rows plus the column's 10-pixel top and bottom padding take 84 of the
        ' section's 88 pixels.
        sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88})

        With sections(0)
            .AddViewColumn(New ViewColumn With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            ' Rows are reached by index straight after being added, so ViewRows(0) and ViewRows(1)
            ' only point at the title and subtitle rows while they are added in this order.
            With sections(0).ViewColumns(0)
                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
                .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            End With
        End With

        ' Unlike the header, this section is given no height settings.
        sections.Add(New ViewSection())

        With sections(1)
            .AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})
            ' The single cell gets 5 pixels of padding on its left and right. GetMainPanel runs
            ' again on every call to CreateScreen, so each screen gets a newly built Panel.
            .ViewColumns(0).AddViewRow(New ViewRow With {
                               .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {.Control = GetMainPanel(), .Padding = New Windows.Forms.Padding(5, 0, 5, 0)}
                                                 }
                                          })
        End With

        ' HEADER_PANEL, CONTENT_PANEL and SCREEN_PANEL come from the imported View constants.
        Return New LayoutPanel(sections) With {.Id = SCREEN_PANEL}
    End Function

#Region "Screen"

    ''' <summary>
    ''' The first section holds the two 600-pixel form columns, and the second is the 55-pixel
    ''' footer with the action buttons.
    ''' </summary>
    Private Function GetMainPanel() As Panel
        Dim sections As New List(Of ViewSection)
        ' The 629 matches the left column exactly: its rows take 29+29+29+246+29+247 = 609 pixels,
        ' plus 10 pixels of top and bottom padding.
        sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 629})

        With sections(0)
            ' In every left-column row the label cell is a fixed 100 pixels and the control cell
            ' takes 100 percent of what remains. Each cell has 6 pixels of bottom padding to space
            ' the rows apart.
            .AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            With sections(0).ViewColumns(0)
                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxReturnTypeFullNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxReturnTypeFullNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ScreenFullCaptionTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ScreenFullCaptionTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ColumnNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ColumnNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

                ' The caption row is given 246 pixels, far taller than the 29-pixel single-line
                ' rows around it.
                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 246})
                .ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CaptionTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CaptionTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                ' This empty cell has no control and takes the full percentage width, leaving the
                ' fixed 100-pixel keyword button at the far end of the row.
                .ViewRows(4).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
                .ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_AddDBCaptionKeywordButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})

                ' The master caption row, at 247 pixels, is one pixel taller than the caption row
                ' above and closes the 609-pixel total.
                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 247})
                .ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MasterCaptionTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MasterCaptionTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            End With


            ' The right column is as wide as the left, but its labels get 150 pixels. Its rows add
            ' up to 29×3+246 = 333 pixels, so space is left below the notes box inside the
            ' 629-pixel section.
            .AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The same index rule applies here: ViewRows(0) through ViewRows(3) follow the order
            ' in which the AddViewRow calls run.
            With sections(0).ViewColumns(1)
                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CopyQuestionInfoStatusIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CopyQuestionInfoStatusIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHExportQuestionInfoStatusIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHExportQuestionInfoStatusIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
                .ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHImportQuestionInfoStatusIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CCHImportQuestionInfoStatusIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 246})
                .ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InternalNotesTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
                .ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.InternalNotesTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            End With
        End With

        ' The 55 pixels hold the 5-pixel separator row and the 40-pixel button row, plus the
        ' column's 10 pixels of bottom padding.
        sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
        With sections(1)
            .AddViewColumn(New ViewColumn With {.Padding = New Windows.Forms.Padding(5, 0, 5, 10)})
            With sections(1).ViewColumns(0)
                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
                ' A new Separator is created here on each build rather than taken from the
                ' configuration.
                .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})

                .AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
                ' An empty cell with no size settings comes before the three fixed 100-pixel
                ' buttons.
                .ViewRows(1).ViewCells.Add(New ViewCell())
                ' Delete and Cancel have 10 pixels of right padding to separate them from the next
                ' button, and Save, the last one, has none. All three have 10 pixels of top
                ' padding inside the 40-pixel row.
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 10, 10, 0)})
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 10, 10, 0)})
                .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 10, 0, 0)})
            End With
        End With

        ' The two-section list becomes the content of the returned Panel, which CreateScreen
        ' places in its content cell.
        Return New Panel(sections)
    End Function

#End Region

End Class
End Namespace
