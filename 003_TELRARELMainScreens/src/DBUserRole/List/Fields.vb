Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports Telerik.WinControls.UI

Namespace DBUserRole.List

	''' <summary>
	''' Builds the header labels, the add button, the single tab and the grid column definitions for
	''' the user rights role list. Every tab, column and the grid itself is tied to the "Admin" group.
	''' </summary>
	Public Class Fields
		Implements IFields

#Region " Screen Variables "
		Private ReadOnly _cfg As Configuration
#End Region

#Region " Fields "
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

		
		Public Property Tabs As TabStrip
		Public Property GridSaveButton As Button
		Public Property GridCancelButton As Button


#Region " Grid "
		Public Property GridTab As Tab

		Public Property Grid As Grid
		''' <summary>
		''' These column objects are Shared, so building a second Fields replaces them for every
		''' instance. The grid below receives this type.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property UserRoleID As GridColumn
			Public Shared Property UserRoleName As GridColumn
			Public Shared Property IsClient As GridColumn
			Public Shared Property UserCount As GridColumn
			Public Shared Property ViewDBUserButton As GridColumn
			Public Shared Property DeleteButton As GridColumn
		End Structure
#End Region

#End Region

		Public Sub New(configuration As Configuration)
			_cfg = configuration

#Region " Header "
			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Drawing.Color.White,
				.Caption = "User Rights Roles"
			}

			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12, False, False),
				.ForeColor = Drawing.Color.Yellow
			}

			' The caption is fixed when the screen is built and does not follow later changes to
			' the current user.
			HeaderPanelUserInfoLabel = New Label With {
				.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = StyleHelper.GetFont(),
				.ForeColor = Drawing.Color.White,
				.TextAlignment = Drawing.ContentAlignment.TopRight
			}
#End Region

#Region " Tabs "
			GridTab = New Tab With {
				.Name = TAB_GRID,
				.Caption = "User Rights Roles"
			}
			' This group name is repeated on the add button, each column and the grid, so keep all
			' copies identical when renaming it.
			GridTab.ControlPermissions.SecurityGroup = "Admin"

			' A new role is typed on the grid's new row and kept by Save.
			GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
			GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

#End Region

#Region " Grid "
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.GridColumn)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.GridColumn)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.GridColumn)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.GridColumn)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.GridColumn, , 21, PinnedColumnPosition.Left)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.GridColumn)

			' This is the key column. Its field name must match the key field passed to the grid
			' below.
			Grid_Columns.UserRoleID = New GridColumn(DAL.Silos.DBUserRole.Fields.USERROLEID, ColumnType.GridKeyColumn)
			Grid_Columns.UserRoleName = New GridColumn(DAL.Silos.DBUserRole.Fields.USERROLENAME, ColumnType.GridColumn, "Role", , , PermissionType.EditAndView, , , True, , 60, , , "Admin")
			Grid_Columns.IsClient = New GridColumn(DAL.Silos.DBUserRole.Fields.ISCLIENT, ColumnType.GridColumn, "Client", , , PermissionType.ReadOnly, , , , , 15, , , "Admin")
			Grid_Columns.UserCount = New GridColumn(DAL.Silos.DBUserRole.Fields.USERCOUNT, ColumnType.GridColumn, "Users", , , PermissionType.ReadOnly, , , , , 25, , , "Admin")
			' The button column has no data field behind it, so its name is the GRID_ constant. It
			' is the only column with full permission, while all data columns are read-only.
			' Opens the Users list filtered by this row's role.
			Grid_Columns.ViewDBUserButton = New GridColumn(GRID_VIEWDBUSERBUTTON, ColumnType.ButtonColumn, "View Users", 85, PinnedColumnPosition.Right, PermissionType.Full, False, , , , , , , "Admin")
			Grid_Columns.DeleteButton = New GridColumn(GRID_DELETEBUTTON, ColumnType.GridButtonColumn, "X", 29, PinnedColumnPosition.Right, PermissionType.Full, True, , , , , , , "Admin")

			Grid = New Grid("Grid", GetType(Grid_Columns),
							DAL.Silos.DBUserRole.Fields.USERROLEID, PermissionType.Full, , , , , , , "Admin", True)
#End Region

			Tabs = New TabStrip(New List(Of Tab)({GridTab}), TAB_GRID)
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

	End Class

End Namespace
