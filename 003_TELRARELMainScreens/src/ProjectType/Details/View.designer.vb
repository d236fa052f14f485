Imports System.Windows.Forms

Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ProjectType.Details
    Public Class View

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        Public Function CreateScreen() As LayoutPanel

            Dim layout As New List(Of ViewSection)
            layout.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118})
            layout(0).AddViewColumn(
                New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MainFormSV.ApplicationColor, .ForeColor = MainFormSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.HeaderPanelTitleLabel})
            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 300, .Control = _cfg.Fields.HeaderPanelUserInfoLabel})
            layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            layout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.HeaderPanelSubTitleLabel})
            layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 160, .Control = _cfg.Fields.DeleteButton, .Padding = New Padding(0, 0, 10, 0)})
            layout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
            layout.Add(New ViewSection())
            layout(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            layout(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})
            Return New LayoutPanel(layout) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            ' Define the view layout
            Dim layout As New List(Of ViewSection)

            ' Content Panel
            layout.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            layout(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 170, .Control = _cfg.Fields.ProjectTypeCodeTextBox_Label, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.ProjectTypeCodeTextBox, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 170, .Control = _cfg.Fields.ProjectTypeNameTextBox_Label, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.ProjectTypeNameTextBox, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 170, .Control = _cfg.Fields.TaxAuthorityIDComboBox_Label, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.TaxAuthorityIDComboBox, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 170, .Control = _cfg.Fields.DefaultFilingMethodIDComboBox_Label, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.DefaultFilingMethodIDComboBox, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 170, .Control = _cfg.Fields.DefaultDueDayTextBox_Label, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 75, .Control = _cfg.Fields.DefaultDueDayTextBox, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 75, .Control = _cfg.Fields.DefaultDueMonthIDComboBox_Label, .Padding = New Padding(15, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 75, .Control = _cfg.Fields.DefaultDueMonthIDComboBox, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 100, .Control = _cfg.Fields.DefaultDueYearOffsetTextBox_Label, .Padding = New Padding(15, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.DefaultDueYearOffsetTextBox, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 170, .Control = _cfg.Fields.HasParentProjectCheckBox_Label, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.HasParentProjectCheckBox, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 170, .Control = _cfg.Fields.IsMultiYearCheckBox_Label, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.IsMultiYearCheckBox, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 170, .Control = _cfg.Fields.IsActiveCheckBox_Label, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.IsActiveCheckBox, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            layout(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.ProjectTypeExtensionTypeGrid, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            layout(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            layout(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.ProjectTypeEfficiencyGrid_Label, .Padding = New Padding(0, 0, 0, 6)})
            layout(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            layout(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Control = _cfg.Fields.ProjectTypeEfficiencyGrid, .Padding = New Padding(0, 0, 0, 6)})

            layout(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            layout(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            layout(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

            layout.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

            layout(1).AddViewColumn(New ViewColumn())
            layout(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            layout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            layout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 100, .Control = _cfg.Fields.MainCancelButton, .Padding = New Padding(0, 0, 10, 0)})
            layout(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 100, .Control = _cfg.Fields.MainSaveButton, .Padding = New Padding(0, 0, 10, 0)})
            Dim layoutPanel As New RalnoRo.WinForms.Layout.Panels.Panel(layout)

            layoutPanel.AutoScrollMinSize = New Drawing.Size(1704, 759)
            layoutPanel.AutoScroll = True

            Return layoutPanel

        End Function
    End Class
End Namespace
