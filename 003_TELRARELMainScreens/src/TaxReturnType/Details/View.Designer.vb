Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace TaxReturnType.Details
Public Class View

#Region "Constructor"

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Initialise"

    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

#End Region

#Region "Create Screen"

    Public Function CreateScreen() As LayoutPanel

        Dim _sections As New List(Of ViewSection) From
        {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}
        }

        _sections(0).AddViewColumn(
            New ViewColumn With
            {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        _sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            }
        )

        _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )

        _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = SizeType.Absolute,
                .Width = 300
            }
        )

        _sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            }
        )

        _sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )

        _sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            }
        )

        _sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        _sections.Add(New ViewSection())

        _sections(1).AddViewColumn(
            New ViewColumn With
            {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
            }
        )

        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
        _cfg.Fields.Tabs.AddTabToTabDock("TaxReturnTypeTaxPeriod", GetTaxReturnTypeTaxPeriodPanel)
        _cfg.Fields.Tabs.AddTabToTabDock("TaxReturnTypeIncomeType", GetTaxReturnTypeIncomeTypePanel)

        _sections(1).ViewColumns(0).AddViewRow(
            New ViewRow With
            {
                .ViewCells = New List(Of ViewCell) From
                {
                    New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                }
            }
        )

        Return New LayoutPanel(_sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim _sections As New List(Of ViewSection) From
        {
            New ViewSection() With {
                 .HeightSizeType = SizeType.Percent,
                 .Height = 100
            }
        }

        _sections(0).AddViewColumn(
            New ViewColumn With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        _sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With
            {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            }
        )

        _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.Grid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        _sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        _sections(1).AddViewColumn(New ViewColumn())
        _sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())

        _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                                                                {
                                                                    .Control = _cfg.Fields.GridCancelButton,
                                                                    .WidthSizeType = SizeType.Absolute,
                                                                    .Width = 100,
                                                                    .Padding = New Padding(0, 0, 10, 0)
                                                                })

        _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                                                                {
                                                                    .Control = _cfg.Fields.GridSaveButton,
                                                                    .WidthSizeType = SizeType.Absolute,
                                                                    .Width = 100,
                                                                    .Padding = New Padding(0, 0, 10, 0)
                                                                })
        Dim _panel = New RalnoRo.WinForms.Layout.Panels.Panel(_sections)

        _panel.AutoScrollMinSize = New Drawing.Size(1704, 240)
        _panel.AutoScroll = True

        Return _panel
    End Function

    Private Function GetTaxReturnTypeTaxPeriodPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim _sections As New List(Of ViewSection) From
        {
            New ViewSection() With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 68
            },
            New ViewSection() With
            {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            }
        }

        _sections(0).AddViewColumn(
            New ViewColumn With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        _sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            }
        )

        _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )

        _sections(0).AddViewColumn(
            New ViewColumn With
            {
                .WidthSizeType = SizeType.Absolute,
                .Width = 500,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        _sections(0).ViewColumns(1).AddViewRow(
            New ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            }
        )

        _sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        _sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        _sections(0).ViewColumns(1).AddViewRow(
            New ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            }
        )

        _sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        _sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        _sections(1).AddViewColumn(
            New ViewColumn With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        _sections(1).ViewColumns(0).AddViewRow(
            New ViewRow With
            {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            }
        )

        _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.TaxReturnTypeTaxPeriodGrid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        _sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        _sections(2).AddViewColumn(New ViewColumn())
        _sections(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        _sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())

        _sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                                                                {
                                                                    .Control = _cfg.Fields.TaxReturnTypeTaxPeriodCancelButton,
                                                                    .WidthSizeType = SizeType.Absolute,
                                                                    .Width = 100,
                                                                    .Padding = New Padding(0, 0, 10, 0)
                                                                })

        _sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                                                                {
                                                                    .Control = _cfg.Fields.TaxReturnTypeTaxPeriodSaveButton,
                                                                    .WidthSizeType = SizeType.Absolute,
                                                                    .Width = 100,
                                                                    .Padding = New Padding(0, 0, 10, 0)
                                                                })

        Dim _panel = New RalnoRo.WinForms.Layout.Panels.Panel(_sections)

        _panel.AutoScrollMinSize = New Drawing.Size(1704, 298)
        _panel.AutoScroll = True

        Return _panel
    End Function

    Private Function GetTaxReturnTypeIncomeTypePanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim _sections As New List(Of ViewSection) From
        {
            New ViewSection() With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 68
            },
            New ViewSection() With
            {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            }
        }

        _sections(0).AddViewColumn(
            New ViewColumn With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        _sections(0).ViewColumns(0).AddViewRow(
            New ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            }
        )

        _sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )

        _sections(0).AddViewColumn(
            New ViewColumn With
            {
                .WidthSizeType = SizeType.Absolute,
                .Width = 500,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        _sections(0).ViewColumns(1).AddViewRow(
            New ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            }
        )

        _sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        _sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        _sections(0).ViewColumns(1).AddViewRow(
            New ViewRow With
            {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            }
        )

        _sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.TaxReturnTypeIncomeType_IsActiveFilterCheckBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 150,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        _sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.TaxReturnTypeIncomeType_IsActiveFilterCheckBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        _sections(1).AddViewColumn(
            New ViewColumn With
            {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        _sections(1).ViewColumns(0).AddViewRow(
            New ViewRow With
            {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            }
        )

        _sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell With
            {
                .Control = _cfg.Fields.TaxReturnTypeIncomeTypeGrid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        _sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        _sections(2).AddViewColumn(New ViewColumn())
        _sections(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        _sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())

        _sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                                                                {
                                                                    .Control = _cfg.Fields.TaxReturnTypeIncomeTypeCancelButton,
                                                                    .WidthSizeType = SizeType.Absolute,
                                                                    .Width = 100,
                                                                    .Padding = New Padding(0, 0, 10, 0)
                                                                })

        _sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With
                                                                {
                                                                    .Control = _cfg.Fields.TaxReturnTypeIncomeTypeSaveButton,
                                                                    .WidthSizeType = SizeType.Absolute,
                                                                    .Width = 100,
                                                                    .Padding = New Padding(0, 0, 10, 0)
                                                                })

        Dim _panel = New RalnoRo.WinForms.Layout.Panels.Panel(_sections)

        _panel.AutoScrollMinSize = New Drawing.Size(1704, 298)
        _panel.AutoScroll = True

        Return _panel
    End Function

#End Region

End Class
End Namespace
