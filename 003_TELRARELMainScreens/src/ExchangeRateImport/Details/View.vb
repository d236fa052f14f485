' Builds the layout for the exchange-rate import details screen from sections, columns, rows and
' cells. The top section is a fixed-height coloured header with three rows: title and user info,
' subtitle, and the import action buttons. The content section holds a tab dock with two keyed
' tabs. Each tab wraps one grid (valid or invalid import rows) in a scrollable panel. Initialise
' selects a tab by the same key string that CreateScreen registers, so the keys in both places
' must stay identical.
Imports System.Drawing
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ExchangeRateImport.Details
Public Class View

    ''' <summary>
    ''' Shared screen configuration whose Fields supply every control placed in the layout,
    ''' including the tab container.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Public Sub Initialise()
        ' This key must match the first key passed to AddTabToTabDock in CreateScreen.
        _cfg.Fields.Tabs.SelectTab("ExchangeRate_ValidImport")
    End Sub

    Public Function CreateScreen() As LayoutPanel
#Region "Tab header controls"
        ' The 118-pixel header fits its three rows (32 + 32 + 29 = 93) plus the column's 10-pixel
        ' top and bottom padding (113), leaving 5 pixels spare. Changing a row height means
        ' rechecking this total.
        Dim views As New List(Of ViewSection) From
            {
            New ViewSection() _
            With {.HeightSizeType = SizeType.Absolute, .Height = 118}
            }
        views(0).AddViewColumn(New ViewColumn() _
                                   With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor,
                                         .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        views(0).ViewColumns(0).AddViewRow((New ViewRow() _
                                                With {.HeightSizeType = SizeType.Absolute, .Height = 32}))
        ' First row: the title sizes to its content, while the user info label has a fixed
        ' 300-pixel width.
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                                 .WidthSizeType = SizeType.AutoSize, .Width = 100})
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                 .WidthSizeType = SizeType.Absolute, .Width = 300})
        views(0).ViewColumns(0).AddViewRow((New ViewRow() _
                                                With {.HeightSizeType = SizeType.Absolute, .Height = 32}))
        views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                 .WidthSizeType = SizeType.AutoSize, .Width = 100})
        ' Third row holds the action buttons. Each has a fixed width and 10 pixels of right
        ' padding, which acts as the gap before the next button.
        views(0).ViewColumns(0).AddViewRow((New ViewRow() _
                                                With {.HeightSizeType = SizeType.Absolute, .Height = 29}))
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.CommitImportButton,
                                 .WidthSizeType = SizeType.Absolute, .Width = 247,
                                 .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.CancelImportButton,
                                 .WidthSizeType = SizeType.Absolute, .Width = 160,
                                 .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.DiscardInvalidRowsButton,
                                 .WidthSizeType = SizeType.Absolute, .Width = 165,
                                 .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.ExportExchangeRateDate_InvalidImportButton,
                                 .WidthSizeType = SizeType.Absolute, .Width = 322,
                                 .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.ViewExchangeRateDateButton,
                                 .WidthSizeType = SizeType.Absolute, .Width = 179,
                                 .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
        ' This cell ends the button row and has no control and no size settings, so its sizing
        ' follows the layout library's defaults.
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New ViewCell)
#End Region

#Region "Tab content"
        ' The content section sets no size type or height, unlike the header's absolute 118, so it
        ' takes the library's default sizing.
        views.Add(New ViewSection())
        views(1).AddViewColumn(New ViewColumn() _
                                   With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' The two tabs are registered by key before the tab dock is placed in the content row. Tab
        ' order follows call order, with the valid-import tab first.
        _cfg.Fields.Tabs.AddTabToTabDock("ExchangeRate_ValidImport",
                                        GetExchangeRate_ValidImportPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("ExchangeRate_InvalidImport",
                                        GetExchangeRate_InvalidImportPanel())
        ' The content row is a single cell holding the whole tab dock.
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {
            .ViewCells = New List(Of ViewCell) From {
                New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}
        }})

#End Region

        Return New LayoutPanel(views) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the valid-import tab: one auto-sized section, column, row and cell holding the grid.
    ''' There are 10 pixels of padding around the column and 6 pixels below the grid.
    ''' </summary>
    Private Function GetExchangeRate_ValidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim views As New List(Of ViewSection) From {
            New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 100}
        }

        views(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.AutoSize, .Width = 100,
                                                      .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

        views(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 100})
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.ExchangeRate_ValidImportGrid,
                                 .WidthSizeType = SizeType.AutoSize, .Width = 100,
                                 .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        ' With AutoScroll on, the panel shows scroll bars rather than shrinking the grid whenever
        ' it is narrower than 1704 pixels or shorter than 200.
        Dim tabContentPanel = New RalnoRo.WinForms.Layout.Panels.Panel(views) With {.AutoScrollMinSize = New System.Drawing.Size(1704, 200),
                                                     .AutoScroll = True}
        Return tabContentPanel

    End Function

    ''' <summary>
    ''' This panel is laid out exactly like the valid-import panel, except that its cell holds the
    ''' invalid-import grid.
    ''' </summary>
    Private Function GetExchangeRate_InvalidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim views As New List(Of ViewSection) From {
            New ViewSection() With {.HeightSizeType = SizeType.AutoSize, .Height = 100}
        }

        views(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.AutoSize, .Width = 100,
                                                      .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

        views(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.AutoSize, .Height = 100})
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {.Control = _cfg.Fields.ExchangeRate_InvalidImportGrid,
                                 .WidthSizeType = SizeType.AutoSize, .Width = 100,
                                 .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

        Dim tabContentPanel = New RalnoRo.WinForms.Layout.Panels.Panel(views) With {.AutoScrollMinSize = New System.Drawing.Size(1704, 200),
                                                     .AutoScroll = True}
        Return tabContentPanel

    End Function

End Class
End Namespace
