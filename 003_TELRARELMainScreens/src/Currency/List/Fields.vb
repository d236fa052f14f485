' Builds every control of the currencies list once, in the constructor: three header labels, the
' single "Grid" tab, the grid's column definitions and the tab strip that holds the tab.
' Configuration creates this object before the Controller and View, so the Controller can hook
' Grid.RowClick and View can place the labels, grid and tab dock. Columns are kept in shared
' properties of Grid_Columns, so each construction replaces them for every reader, and they must
' be set before the Grid is built from that type.
Option Explicit On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Grids

Imports DAL = TELRAREL.Common.DAL


Namespace Currency.List


	''' <summary>
	''' Builds the header labels, the single grid tab and the grid columns for the currency list,
	''' all in the constructor.
	''' </summary>
	Public Class Fields

		Implements RalnoRo.WinForms.Interfaces.IFields


#Region " Private Method-Level Objects "

		''' <summary>
		''' Owning screen configuration, kept for the tab strip's key handlers at the end of the
		''' constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#End Region


#Region " Properties "

		Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

		Public Property AppScreenID As System.Nullable(Of Integer)

#End Region


#Region " Major Instance Objects "

		''' <summary>
		''' The strip's default tab name "Grid" must match GridTab.Name, the Select Case in
		''' Configuration.Refresh and the key View uses with SelectTab and AddTabToTabDock, or
		''' Refresh skips the grid.
		''' </summary>
		Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

		Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab

#End Region


#Region " Grids "

		''' <summary>
		''' The Grid receives this type, not column instances, so its columns come from these shared
		''' properties.
		''' </summary>
		Friend Structure Grid_Columns

			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			''' <summary>
			''' Grid_RowClick shows COLUMN_ERRORTEXT in a message box only when COLUMN_ERRORBUTTON
			''' is clicked and COLUMN_ERRORFLAG converts to True.
			''' </summary>
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			''' <summary>
			''' Key column; its field name is also passed as the Grid's key.
			''' </summary>
			Public Shared Property CurrencyID As GridColumn
			Public Shared Property CurrencyCode As GridColumn
			Public Shared Property CCHCurrencyText As GridColumn
			Public Shared Property IsClientPrice As GridColumn
			Public Shared Property IsNotUSD As GridColumn

		End Structure

		Public Property Grid As Grid

#End Region


#Region " Methods "

		Public Sub New(
			configuration As Configuration
		)

			_cfg = configuration


			'main header panel bits
			HeaderPanelTitleLabel = New Controls.Labels.Label With {
				.Font = Helpers.StyleHelper.GetFont(14.0, False, False),
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Currencies"
			}

			HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
				.Font = Helpers.StyleHelper.GetFont(12.0, False, False),
				.ForeColor = System.Drawing.Color.Yellow
			}

			' The caption is read from the current user once, when Fields is built.
			HeaderPanelUserInfoLabel = New Controls.Labels.Label With {
				.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = Helpers.StyleHelper.GetFont(8.25, False, False),
				.ForeColor = System.Drawing.Color.White,
				.TextAlignment = System.Drawing.ContentAlignment.TopRight
			}

			'tab for grid of the screen
			GridTab = New Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Currencies"}
			' The same group name is repeated on the columns and the grid, so keep them in step.
			GridTab.ControlPermissions.SecurityGroup = "Admin"

			' Columns

			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String)
			' Only this bookkeeping column gets a width (21) and is pinned left, which keeps the
			' error button in view while the grid scrolls sideways.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String)
			Grid_Columns.CurrencyID = New GridColumn(DAL.Silos.Currency.Fields.CURRENCYID, ColumnType.Key)
			' The list only shows the currencies: usp_GetCurrency has no save, so every column is View.
			Grid_Columns.CurrencyCode = New GridColumn(DAL.Silos.Currency.Fields.CURRENCYCODE, ColumnType.String, "Currency Code", 100, , Security.PermissionType.View, , , , , , , , "Admin")
			' No width is given here, unlike the 100 and 60 of its neighbours.
			Grid_Columns.CCHCurrencyText = New GridColumn(DAL.Silos.Currency.Fields.CCHCURRENCYTEXT, ColumnType.String, "CCH Currency", , , Security.PermissionType.View, , , , , , , , "Admin")
			' vbCrLf splits the header over two lines, so the narrow 60-wide column still fits it.
			Grid_Columns.IsClientPrice = New GridColumn(DAL.Silos.Currency.Fields.ISCLIENTPRICE, ColumnType.YesNo, "Client" & vbCrLf & "Price?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.View, , , , , , , , "Admin", , , , , System.Drawing.ContentAlignment.MiddleCenter)
			Grid_Columns.IsNotUSD = New GridColumn(DAL.Silos.Currency.Fields.ISNOTUSD, ColumnType.YesNo, "Not" & vbCrLf & "USD?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.View, , , , , , , , "Admin", , , , , System.Drawing.ContentAlignment.MiddleCenter)

			' "feed" columns to grid
			Grid = New Grid("Grid", GetType(Grid_Columns), DAL.Silos.Currency.Fields.CURRENCYID, Security.PermissionType.View, allowUpdate:=False, allowDelete:=False, allowInsert:=False, allowFilter:=False, useGroupBy:=False, autoFetchNewDataRowOnceAvailable:=False, securityGroup:="Admin")


			'build the TabStrip
			Tabs = New Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab)({GridTab}), "Grid")

			' Runs last because it needs the finished strip and the stored configuration.
			Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

#End Region


	End Class

End Namespace
