' Creates every control of the error log list once, in its constructor: the header labels, the one
' grid tab, the grid column definitions and the grid, and last the tab strip. The column
' definitions live in Shared properties of Grid_Columns, and the grid is given that type, so the
' grid and DataBinder read the same definitions. DataBinder adds table columns named after the
' COLUMN_ entries. Configuration creates this object before the other collaborators, because
' Controller and View read its controls.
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

Namespace ErrorLog.List

	''' <summary>
	''' Builds the header labels, the add button, the single tab and the grid column definitions for
	''' the error log list. Every tab, column and the grid itself is tied to the "System" group.
	''' </summary>
	Public Class Fields
		Implements IFields

#Region " Screen Variables "
		''' <summary>
		''' Handed to Tabs.UseCustomKeyHandlers at the end of the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration
#End Region

#Region " Fields "
		''' <summary>
		''' These three implement IFields, so code working through that interface reaches the header
		''' labels.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

		
		Public Property Tabs As TabStrip


#Region " Grid "
		Public Property GridTab As Tab

		Public Property Grid As Grid
		''' <summary>
		''' All members are Shared, so each construction of Fields replaces the same column objects,
		''' and every instance sees the newest ones.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property ErrorLogID As GridColumn
			Public Shared Property AddedDateTime As GridColumn
			Public Shared Property EventName As GridColumn
			Public Shared Property ErrorTypeName As GridColumn
			Public Shared Property ErrorText As GridColumn
			Public Shared Property UserName As GridColumn
			Public Shared Property EditErrorLogButton As GridColumn
		End Structure
#End Region

#End Region

		Public Sub New(configuration As Configuration)
			_cfg = configuration

#Region " Header "
			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Drawing.Color.White,
				.Caption = "Error Log"
			}

			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12, False, False),
				.ForeColor = Drawing.Color.Yellow
			}

			' The caption is fixed at construction; for example, display name X and role Y give "X
			' - Y".
			HeaderPanelUserInfoLabel = New Label With {
				.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = StyleHelper.GetFont(),
				.ForeColor = Drawing.Color.White,
				.TextAlignment = Drawing.ContentAlignment.TopRight
			}
#End Region

#Region " Tabs "
			' Its Name, TAB_GRID, is the key View uses for the tab dock and the case for which
			' Configuration.Refresh loads the grid.
			GridTab = New Tab With {
				.Name = TAB_GRID,
				.Caption = "Error Log"
			}
			' This group name is repeated on the add button, each column and the grid, so keep all
			' copies identical when renaming it.
			GridTab.ControlPermissions.SecurityGroup = "System"

#End Region

#Region " Grid "
			' These six columns get names only, unlike the data columns below, which also get
			' captions, read-only permission and the "System" group.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.GridColumn)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.GridColumn)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.GridColumn)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.GridColumn)
			' Alone among the six, the error button column is pinned left, and DataBinder switches
			' its design permission between Visible and Hidden on each refresh.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.GridColumn, , 21, PinnedColumnPosition.Left)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.GridColumn)

			' Key column: DataBinder matches error rows to fetched rows by its ColumnName, and the
			' grid below uses the same field as its key.
			Grid_Columns.ErrorLogID = New GridColumn(DAL.Silos.ErrorLog.Fields.ERRORLOGID, ColumnType.GridKeyColumn)
			Grid_Columns.AddedDateTime = New GridColumn(DAL.Silos.ErrorLog.Fields.ADDEDDATETIME, ColumnType.GridColumn, "Date/Time", , , PermissionType.ReadOnly, , , , , 15, , , "System")
			Grid_Columns.EventName = New GridColumn(DAL.Silos.ErrorLog.Fields.EVENTNAME, ColumnType.GridColumn, "Event", , , PermissionType.ReadOnly, , , , , 25, , , "System")
			Grid_Columns.ErrorTypeName = New GridColumn(DAL.Silos.ErrorLog.Fields.ERRORTYPENAME, ColumnType.GridColumn, "Error Type", , , PermissionType.ReadOnly, , , , , 15, , , "System")
			Grid_Columns.ErrorText = New GridColumn(DAL.Silos.ErrorLog.Fields.ERRORTEXT, ColumnType.GridColumn, "Error", , , PermissionType.ReadOnly, , , , , 30, , , "System")
			Grid_Columns.UserName = New GridColumn(DAL.Silos.ErrorLog.Fields.USERNAME, ColumnType.GridColumn, "User", , , PermissionType.ReadOnly, , , , , 15, , , "System")
			' The button column has no data field behind it, so its name is the GRID_ constant. It
			' is the only column with full permission, while all data columns are read-only.
			Grid_Columns.EditErrorLogButton = New GridColumn(GRID_EDITERRORLOGBUTTON, ColumnType.GridButtonColumn, ">>", 29, PinnedColumnPosition.Right, PermissionType.Full, True, , , , , , , "System")

			Grid = New Grid("Grid", GetType(Grid_Columns),
							DAL.Silos.ErrorLog.Fields.ERRORLOGID, PermissionType.Full, , , , , , , "System")
#End Region

			' GridTab is the only tab, and TAB_GRID is passed as the tab to start on.
			Tabs = New TabStrip(New List(Of Tab)({GridTab}), TAB_GRID)
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

	End Class

End Namespace
