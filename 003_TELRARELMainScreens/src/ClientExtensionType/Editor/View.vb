' Builds the editor screen's layout from the controls held in the configuration's Fields object
' and places each control in a grid of sections, columns, rows and cells. CreateScreen makes a
' fixed-height coloured header with title and subtitle lines above a content area. The content
' area holds the panel that GetMainPanel builds: a form of labelled inputs followed by a bar of
' Delete, Cancel and Save buttons. The class only arranges the controls; their behaviour and
' values come from the configuration.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ClientExtensionType.Editor
Public Class View

    ''' <summary>
    ''' Supplies every labelled input, header label and button placed by the layout methods; it is
    ''' read each time CreateScreen runs.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
        MyBase.New()

        _cfg = config
    End Sub

    ''' <summary>
    ''' Returns the outer screen panel; the content cell calls GetMainPanel, so each call builds a
    ''' new main panel around the configured controls.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim viewSections As New List(Of ViewSection)

        ' The 88-pixel height fits the header column: 10 top padding plus two 32-pixel rows plus
        ' 10 bottom padding gives 84.
        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        viewSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ' The subtitle row must be added before ViewRows(1) is read, because row indices follow
        ' the order of AddViewRow calls.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' This section is given no height size type, unlike the header section.
        viewSections.Add(New ViewSection)
        viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                                New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                                                            }
                                                        })

        Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    Private Function GetMainPanel() As Panel
        Dim viewSections As New List(Of ViewSection)

        ' 223 pixels is an exact fit for the column below: seven 29-pixel rows give 203, plus 10
        ' top and 10 bottom padding.
        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 223})
        ' The form column is held at 500 pixels wide and does not stretch with the screen.
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Each field row pairs a fixed 125-pixel label cell with an input cell sized at 100
        ' percent. The 6-pixel bottom padding leaves a gap inside each 29-pixel row.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' Rows are reached later by position, so inserting or removing a row here shifts every
        ' ViewRows index that follows.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxYearTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxYearTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxAuthorityNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TaxAuthorityNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' Row 3 holds only a separator. It splits the client and tax fields above from the
        ' extension fields below and still uses a full 29-pixel row.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = New Separator, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExtensionTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExtensionTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExtensionDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExtensionDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExtensionStatusIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = New Padding(0, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExtensionStatusIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' 55 pixels fits the button bar: a 5-pixel separator row plus a 40-pixel button row plus
        ' 10 bottom padding.
        viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        viewSections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
        viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' This first cell has no control and no width set, so it sits to the left of the three
        ' fixed 100-pixel button cells.
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
        ' The buttons run left to right as Delete, Cancel, Save. Each has 10 pixels of top
        ' padding, and the first two have 10 pixels of right padding as spacing.
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        ' Save is the last cell, so it gets no right padding.
        viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Return New Panel(viewSections)
    End Function

End Class
End Namespace
