' Builds the exchange rate date import screen and keeps two module-level cache holders, one for
' the valid-rows grid and one for the invalid-rows grid. CreateScreen stacks a fixed-height header
' section above a content section that hosts a tab dock. The header holds a title row, a subtitle
' row and a row of action buttons. The tab dock holds two scrollable panels, one per grid, each
' built by its own private builder. Initialise selects the valid-rows tab by the same key under
' which CreateScreen registers it.
Imports RalnoRo.WinForms.Facades
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants.View

Namespace ExchangeRateDateImport.Details

''' <summary>
''' Because this is a Module, CacheItem is a single shared value for the whole process, not one per
''' screen instance.
''' </summary>
Module ExchangeRateDate_ValidImportGrid_DATA

   Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

   ''' <summary>
   ''' Returns True only when an item is held, the data layer still reports its cache ID, and its
   ''' expiry is strictly later than now. An item expiring exactly now counts as expired. On failure
   ''' the item is cleared, so later calls return False at the first check without going to the data
   ''' layer.
   ''' </summary>
   Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False
      If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateDate_ValidImport.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
         CacheItem = Nothing
         Return False
      End If

      Return True

   End Function

End Module

''' <summary>
''' Same check as the valid-rows module, but it asks the invalid-import data layer whether the cache
''' still exists and holds its own separate shared item.
''' </summary>
Module ExchangeRateDate_InvalidImportGrid_DATA

   Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

   Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False
      If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateDate_InvalidImport.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
         CacheItem = Nothing
         Return False
      End If

      Return True

   End Function

End Module

''' <summary>
''' Both spawn flags start False, so a spawn with default parameters carries no spawn-call value and
''' no visible filter value.
''' </summary>
Public Class SpawnParameters
   Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

   Public Sub New()
      Me.HasSpawnCallValue = False
      Me.HasVisibleFilterSpawnCallValue = False
   End Sub

   Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

   Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class

''' <summary>
''' Turns the controls held in the Configuration's Fields into nested layout objects (section,
''' column, row, cell) and adds no behaviour of its own.
''' </summary>
Public Class View
   Private ReadOnly _cfg As Configuration

   Sub New(config As Configuration)
      _cfg = config
   End Sub

   ''' <summary>
   ''' The key must match, character for character, the key passed to AddTabToTabDock in
   ''' CreateScreen, or no tab is selected by it.
   ''' </summary>
   Sub Initialise()

    _cfg.Fields.Tabs.SelectTab($"ExchangeRateDate_ValidImport")

    End Sub

   ''' <summary>
   ''' Cells are reached by position, in the order they were added. For example, ViewRows(2) is the
   ''' third row added to the header column, so adding or removing a row shifts every index after
   ''' it.
   ''' </summary>
   Function CreateScreen() As LayoutPanel

      Dim sections As New List(Of ViewSection)

      sections.Add(
      New ViewSection With {
         .HeightSizeType = Windows.Forms.SizeType.Absolute,
         .Height = 118
      })

      ' The 10 px padding on every side insets the three header rows from the coloured header
      ' background.
      sections(0).AddViewColumn(
      New ViewColumn With {
         .Id = HEADER_PANEL,
         .BackColor = MAINFORMSV.ApplicationColor,
         .ForeColor = MAINFORMSV.ForeColor,
         .Padding = New Padding(10, 10, 10, 10)
      })

      sections(0).ViewColumns(0).AddViewRow(
         New ViewRow With {
            .HeightSizeType = Windows.Forms.SizeType.Absolute,
            .Height = 32
         })

      ' The title takes the percent-sized remainder of the row, while the user info label keeps a
      ' fixed 300 px beside it.
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New ViewCell With {
         .Control = _cfg.Fields.HeaderPanelTitleLabel,
         .WidthSizeType = Windows.Forms.SizeType.Percent,
         .Width = 100
      })

      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New ViewCell With {
         .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
         .WidthSizeType = Windows.Forms.SizeType.Absolute,
         .Width = 300
      })

      sections(0).ViewColumns(0).AddViewRow(
         New ViewRow With {
            .HeightSizeType = Windows.Forms.SizeType.Absolute,
            .Height = 32
         })

      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New ViewCell With {
         .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
         .WidthSizeType = Windows.Forms.SizeType.Percent,
         .Width = 100
      })

      sections(0).ViewColumns(0).AddViewRow(
         New ViewRow With {
            .HeightSizeType = Windows.Forms.SizeType.Absolute,
            .Height = 29
         })

      ' The five buttons have fixed widths summing to 991 px (179+160+165+315+172), each with 10
      ' px of right padding to space it from the next.
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
      New ViewCell With {
         .Control = _cfg.Fields.CommitImportButton,
         .WidthSizeType = Windows.Forms.SizeType.Absolute,
         .Width = 179,
         .Padding = New Padding(0, 0, 10, 0)
      })

      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
      New ViewCell With {
         .Control = _cfg.Fields.CancelImportButton,
         .WidthSizeType = Windows.Forms.SizeType.Absolute,
         .Width = 160,
         .Padding = New Padding(0, 0, 10, 0)
      })

      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
      New ViewCell With {
         .Control = _cfg.Fields.DiscardInvalidRowsButton,
         .WidthSizeType = Windows.Forms.SizeType.Absolute,
         .Width = 165,
         .Padding = New Padding(0, 0, 10, 0)
      })

      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
      New ViewCell With {
         .Control = _cfg.Fields.ExportExchangeRateDate_InvalidImportButton,
         .WidthSizeType = Windows.Forms.SizeType.Absolute,
         .Width = 315,
         .Padding = New Padding(0, 0, 10, 0)
      })

      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
      New ViewCell With {
         .Control = _cfg.Fields.ViewExchangeRateDateButton,
         .WidthSizeType = Windows.Forms.SizeType.Absolute,
         .Width = 172,
         .Padding = New Padding(0, 0, 10, 0)
      })

      ' This last cell has no control and no explicit size, so it follows the layout's default
      ' sizing after the five buttons.
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

      ' This section sets no height type, so it is sized by ViewSection's defaults below the 118
      ' px header.
      sections.Add(New ViewSection)

      sections(1).AddViewColumn(
         New ViewColumn With {
            .Id = CONTENT_PANEL
         })

      ' Both tab panels are registered in the dock before the dock control is placed in the
      ' content cell below.
      _cfg.Fields.Tabs.AddTabToTabDock("ExchangeRateDate_ValidImport", GetExchangeRateDate_ValidImportPanel())
      _cfg.Fields.Tabs.AddTabToTabDock("ExchangeRateDate_InvalidImport", GetExchangeRateDate_InvalidImportPanel())
      sections(1).ViewColumns(0).AddViewRow(
         New ViewRow With
         { _
         .ViewCells = New List(Of ViewCell) From
         {
            New ViewCell With
            {
               .Control = _cfg.Fields.Tabs.TabDock
            }
         }
         }
      )

      Dim sc As New LayoutPanel(sections)
      sc.Id = SCREEN_PANEL

      Return sc

   End Function

   ''' <summary>
   ''' A single section, column and row at 100% each let the valid-rows grid fill the panel, with 6
   ''' px of padding below it.
   ''' </summary>
   Private Function GetExchangeRateDate_ValidImportPanel() As Panel

      Dim sections As New List(Of ViewSection)({
            New ViewSection With {
               .HeightSizeType = Windows.Forms.SizeType.Percent,
               .Height = 100
            }
         }
      )

      sections(0).AddViewColumn(
         New ViewColumn With {
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
         }
      )

      sections(0).ViewColumns(0).AddViewRow(
         New ViewRow With {
            .HeightSizeType = Windows.Forms.SizeType.Percent,
            .Height = 100
         }
      )

      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New ViewCell With {
         .Control = _cfg.Fields.ExchangeRateDate_ValidImportGrid,
         .WidthSizeType = Windows.Forms.SizeType.Percent,
         .Width = 100,
         .Padding = New Padding(0, 0, 0, 6)
      })

      Dim p As New Panel(sections, Nothing)
      ' AutoScroll shows scrollbars once the visible area is narrower than 1704 px or shorter than
      ' 200 px, rather than squeezing the grid.
      p.AutoScrollMinSize = New Size(1703 + 1, 200)
      p.AutoScroll = True
      Return p

   End Function

   ''' <summary>
   ''' Mirrors the valid-rows builder, but places the invalid-rows grid.
   ''' </summary>
   Private Function GetExchangeRateDate_InvalidImportPanel() As Panel

      Dim sections As New List(Of ViewSection)({
            New ViewSection With {
               .HeightSizeType = Windows.Forms.SizeType.Percent,
               .Height = 100
            }
         }
      )

      sections(0).AddViewColumn(
         New ViewColumn With {
            .WidthSizeType = Windows.Forms.SizeType.Percent,
            .Width = 100,
            .Padding = New Padding(10, 10, 10, 10)
         }
      )

      sections(0).ViewColumns(0).AddViewRow(
         New ViewRow With {
            .HeightSizeType = Windows.Forms.SizeType.Percent,
            .Height = 100
         }
      )

      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New ViewCell With {
         .Control = _cfg.Fields.ExchangeRateDate_InvalidImportGrid,
         .WidthSizeType = Windows.Forms.SizeType.Percent,
         .Width = 100,
         .Padding = New Padding(0, 0, 0, 6)
      })
      
      Dim p As New Panel(sections, Nothing)
      p.AutoScrollMinSize = New Size(1703 + 1, 200)
      p.AutoScroll = True
      Return p

   End Function


End Class

End Namespace
