' Defines the office list screen: white and yellow header labels, one "Offices" tab and a grid of
' read-only office columns with an edit button per row. The constructor builds everything in
' order, ending with the tab strip, which needs the finished tab. The grid is given the
' Grid_Columns type, so the shared column properties are filled in before the Grid is constructed.
' Access to the tab, columns and grid is limited to the "User Data Admin" security group.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos
Imports Telerik.WinControls.UI

Namespace Office.List

	Public Class Fields
		Implements IFields

#Region " Screen Variables "
		''' <summary>
		''' Kept so the constructor can pass it to the tab strip's key handlers at the end.
		''' </summary>
		Private ReadOnly _cfg As Configuration
#End Region

#Region " Fields "
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

		Public Property AppScreenID As System.Nullable(Of Int32) = 4690

		Public Property Tabs As TabStrip

#Region " Grid "
		Public Property GridTab As Tab

		Public Property Grid As Grid
		''' <summary>
		''' The properties are Shared, so there is one set per process. Every new Fields instance
		''' overwrites them for all screens that read them.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property OfficeID As GridColumn
			Public Shared Property OfficeName As GridColumn
			Public Shared Property ServiceLineName As GridColumn
			Public Shared Property CCHOfficeName As GridColumn
			Public Shared Property CurrencyCode As GridColumn
			Public Shared Property WorkflowTypeName As GridColumn
			Public Shared Property EmailRemoteServerUserName As GridColumn
			Public Shared Property EditOfficeButton As GridColumn
		End Structure
#End Region

#End Region

		Public Sub New(configuration As Configuration)
			_cfg = configuration

#Region " Header "
			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Drawing.Color.White,
				.Caption = "Offices"
			}

			' No caption is set here, so the subtitle starts empty until other code fills it.
			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12, False, False),
				.ForeColor = Drawing.Color.Yellow
			}

			' The caption is built once, from the user who is current when the screen is
			' constructed. It does not follow later changes to that user.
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
				.Name = "Grid",
				.Caption = "Offices"
			}
			' The tab uses the same security group string as the grid and every data column, so
			' all of them are gated consistently.
			GridTab.ControlPermissions.SecurityGroup = "User Data Admin"

#End Region

#Region " Grid "
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.GridColumn)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.GridColumn)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.GridColumn)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.GridColumn)
			' Of the status columns, only the error button gets a width of 21 and is pinned to the
			' left, so it stays visible while scrolling.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.GridColumn, , 21, PinnedColumnPosition.Left)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.GridColumn)

			' The key column uses the OFFICEID field, the same field passed as the grid's key
			' below; the two must stay in step.
			Grid_Columns.OfficeID = New GridColumn(Office_List.Fields.OFFICEID, ColumnType.GridKeyColumn)
			Grid_Columns.OfficeName = New GridColumn(Office_List.Fields.OFFICENAME, ColumnType.GridColumn, "Office", , , PermissionType.ReadOnly, , , , , 25, , , "User Data Admin")
			Grid_Columns.ServiceLineName = New GridColumn(Office_List.Fields.SERVICELINENAME, ColumnType.GridColumn, "Service Line", , , PermissionType.ReadOnly, , , , , 25, , , "User Data Admin")
			Grid_Columns.CCHOfficeName = New GridColumn(Office_List.Fields.CCHOFFICENAME, ColumnType.GridColumn, "CCH Office", , , PermissionType.ReadOnly, , , , , 25, , , "User Data Admin")
			Grid_Columns.CurrencyCode = New GridColumn(Office_List.Fields.CURRENCYCODE, ColumnType.GridColumn, "Currency", , , PermissionType.ReadOnly, , , , , 3, , , "User Data Admin")
			Grid_Columns.WorkflowTypeName = New GridColumn(Office_List.Fields.WORKFLOWTYPENAME, ColumnType.GridColumn, "Workflow Type", , , PermissionType.ReadOnly, , , , , 15, , , "User Data Admin")
			Grid_Columns.EmailRemoteServerUserName = New GridColumn(Office_List.Fields.EMAILREMOTESERVERUSERNAME, ColumnType.GridColumn, "From Email Address", , , PermissionType.ReadOnly, , , , , 50, , , "User Data Admin")
			' Pinned to the right with Full permission so the ">>" button stays clickable, while
			' the data columns are read-only.
			Grid_Columns.EditOfficeButton = New GridColumn("GRID_EDITOFFICEBUTTON", ColumnType.GridButtonColumn, ">>", 29, PinnedColumnPosition.Right, PermissionType.Full, True, , , , , , , "User Data Admin")

			Grid = New Grid("Grid", GetType(Grid_Columns),
							Office_List.Fields.OFFICEID, PermissionType.Full, , , , , , , "User Data Admin")
#End Region

			' The strip holds only GridTab. Its second argument, "Grid", matches GridTab.Name.
			Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

	End Class

End Namespace
