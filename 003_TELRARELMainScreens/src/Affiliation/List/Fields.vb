' Builds every control the affiliation list screen uses: the header labels, the single grid tab,
' the Save and Cancel buttons, the grid's columns, the grid itself, and the tab strip that holds
' the tab. The column definitions are shared properties on Grid_Columns. The data binder reads
' them by ColumnName to add matching DataTable columns and to query row state. Grid_DATA keeps the
' last fetched affiliation cache item and reports whether it is still usable. The view takes its
' controls straight from these properties, so they stay Nothing until this constructor has run.
Namespace Affiliation.List
	Public Class Fields
		Implements RalnoRo.WinForms.Interfaces.IFields

		Public Sub New(configuration As RalnoRo.WinForms.Base.Configuration)
			' Stored first, so the tab strip's custom key handlers at the end of the constructor
			' receive it.
			_cfg = configuration
			HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Company Affiliations"}
			HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}
			' The caption is the current user's display name and role joined by " - ", read once
			' when Fields is built.
			HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False), .ForeColor = System.Drawing.Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}

			'Tab Declarations and Field Menipulation
			GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Company Affiliations"}
			' The tab, the Save button, the grid and the editable columns all carry the same "User
			' Data Admin" security group, so changing access means changing each of them.
			GridTab.ControlPermissions.SecurityGroup = "User Data Admin"

			'Common Action Buttons for Tabs Control declarations and manipulation
			GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
			' Only Save is flagged IsDataAction; neither button is a default tab stop.
			GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			GridSaveButton.ControlPermissions.SecurityGroup = "User Data Admin"

			' The data binder names its extra DataTable columns after these columns' ColumnName
			' and reads row state through them. That state covers valid, changed, deleted, error
			' flag and error text, so these columns carry per-row edit state rather than
			' affiliation data.
			Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.String)
			Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.String)
			Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.String)
			Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.String)
			' This column is 21 wide and pinned left. On refresh, the data binder sets its design
			' permission to AllowAction when at least one failed row is put back into the grid,
			' and to AccessDenied otherwise.
			Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left)
			Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.String)

			' The grid key further down uses this same AFFILIATIONID constant, so the key and
			' this column always name one field.
			Grid_Columns.AffiliationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.Affiliation.Fields.AFFILIATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Long)
			Grid_Columns.AffiliationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.Affiliation.Fields.AFFILIATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Company" & vbCrLf & "Affiliation", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.EditAndView, False, False, True, True, 35, Nothing, Nothing, "User Data Admin")

			Grid_Columns.IsActive = New RalnoRo.WinForms.Controls.Grids.GridColumn(Common.DAL.Silos.Affiliation.Fields.ISACTIVE, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.EditAndView, False, False, True, False, Nothing, Nothing, Nothing, "User Data Admin", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, True, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The name is the same text as the GRID_DELETEBUTTON constant; the column shows an "X"
			' glyph, 22 wide, pinned right.
			Grid_Columns.DeleteButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Glyph, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.EditAndView, False, True, False, False, Nothing, Nothing, Nothing, "User Data Admin")

			'Common Data Grid Declarations and manipulation
			Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), Common.DAL.Silos.Affiliation.Fields.AFFILIATIONID, RalnoRo.WinForms.Security.PermissionType.EditAndView, False, False, False, False, False, False, "User Data Admin", True, Nothing, Nothing, Nothing, False, False)

			'Tab control assignments and enabling of custom key handlers
			Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab) From {GridTab}, "Grid")
			' Runs last, on the finished tab strip, with the configuration stored at the top of
			' the constructor.
			Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

		Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

		Public Property AppScreenID As Integer?

		Private ReadOnly _cfg As RalnoRo.WinForms.Base.Configuration

		Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
		Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
		Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
		Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
		''' <summary>
		''' Because the properties are Shared, there is one set of columns for the whole program.
		''' Each new Fields instance replaces them, and the data binder reaches them as
		''' Fields.Grid_Columns without an instance.
		''' </summary>
		Friend Structure Grid_Columns

			Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

			'Data Fields
			Public Shared Property AffiliationID As RalnoRo.WinForms.Controls.Grids.GridColumn
			Public Shared Property AffiliationName As RalnoRo.WinForms.Controls.Grids.GridColumn
			Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn

			Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn

		End Structure

		Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

	End Class

	''' <summary>
	''' Holds the result of the last affiliation fetch; the data binder replaces CacheItem on every
	''' grid refresh.
	''' </summary>
	Module Grid_DATA
		Public Property CacheItem As Common.DAL.Framework.CacheItem

		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then
				Return False
			ElseIf Not Common.Helpers.RENNONOR.DataLayer.Affiliation.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If
			Return True
		End Function
	End Module
End Namespace
