' Builds the tax-return details screen as a LayoutPanel with two stacked sections. The first is a
' fixed-height header with title and user-info labels, a subtitle, and a row of action buttons.
' The second is a content area that holds the tab dock. Every control comes from the Configuration
' given to the constructor, and this class only places those controls. CreateScreen registers five
' tabs by name, including "Main", which Initialise later selects by that same name.
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms
Imports Telerik.WinControls.UI

Namespace TaxReturn.Details
Partial Public Class View

    ''' <summary>
    ''' Set once in the constructor; its Fields supply every placed control and the tab container
    ''' that both CreateScreen and Initialise use.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(config As Configuration)
        _cfg = config
    End Sub

    Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Main")
    End Sub

    Function CreateScreen() As LayoutPanel

        ' The header section is fixed at 118 pixels. Its three rows (32 + 32 + 29 = 93) plus the
        ' column's top and bottom padding of 10 each come to 113, which fits inside it.
        Dim sections As New List(Of ViewSection) From {New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}}

        ' ################################################################################
        ' SPECIFY HEADER LAYOUT
        ' ################################################################################

        sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                       .BackColor = MAINFORMSV.ApplicationColor,
                                                       .ForeColor = MAINFORMSV.ForeColor,
                                                       .Padding = New Padding(10, 10, 10, 10)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        ' The title cell is sized by percent while the user-info cell beside it stays at a fixed
        ' 300 pixels.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Each button cell is 160 pixels wide, and its 10-pixel right padding spaces it from the
        ' next. The export checklist cell is wider at 192, so the eight buttons take 7 × 160 + 192
        ' = 1312 pixels.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConfirmButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompleteButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CancelTaxReturnButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditTaxReturnFileButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ViewChangeLogButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ViewProjectButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportFrontloadChecklistButton, .WidthSizeType = SizeType.Absolute, .Width = 192, .Padding = New Padding(0, 0, 10, 0)})
        ' A trailing empty cell with no size settings follows the buttons.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        ' The content section gets no height settings, unlike the fixed header.
        sections.Add(New ViewSection())
        sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' Tabs are added in this order under these names. "Main" must match the name Initialise
        ' selects.
        _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("Filing", GetFilingPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("TaxReturnComplexity", GetTaxReturnComplexityPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("CCHExportError", GetCCHExportErrorPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("TaxReturn_WinScreen", GetTaxReturn_WinScreenPanel())
        ' The whole tab dock sits as the single cell of the content column's only row.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

        Return New LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

End Class
End Namespace
