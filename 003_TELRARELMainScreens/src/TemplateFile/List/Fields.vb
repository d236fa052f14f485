' Builds every header label, button, tab, grid column and the grid once, in the constructor, and
' exposes them as properties for the screen's view and logic to place and wire. The columns are
' stored in shared properties of Grid_Columns, so each new Fields instance replaces the columns
' seen by all instances. All columns are assigned before the Grid is created, and the Grid is
' handed the Grid_Columns type together with the same key field as the key column. The tab strip
' is built last from the one grid tab, and the stored configuration is passed to its key handlers.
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

Namespace TemplateFile.List

	''' <summary>
	''' Builds the header labels, the add button, the single tab and the grid column definitions for
	''' the template file list. Every tab, column and the grid itself is tied to the "Admin" group.
	''' </summary>
	Public Class Fields
		Implements IFields

#Region " Screen Variables "
		''' <summary>
		''' Kept for the UseCustomKeyHandlers call at the end of the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration
#End Region

#Region " Fields "
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

		
		''' <summary>
		''' Holds only GridTab, with TAB_GRID as its default key.
		''' </summary>
		Public Property Tabs As TabStrip

		Public Property AddTemplateFileButton As Button

#Region " Grid "
		Public Property GridTab As Tab

		Public Property Grid As Grid
		''' <summary>
		''' Shared properties: they hold whatever the most recent constructor assigned, not a
		''' per-instance set.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property TemplateFileID As GridColumn
			Public Shared Property TemplateName As GridColumn
			Public Shared Property TemplateDesc As GridColumn
			Public Shared Property FileName As GridColumn
			Public Shared Property LastUpdatedText As GridColumn
			Public Shared Property DownloadFileButton As GridColumn
			Public Shared Property ViewFileButton As GridColumn
			Public Shared Property EditTemplateFileButton As GridColumn
		End Structure
#End Region

#End Region

		Public Sub New(configuration As Configuration)
			_cfg = configuration

#Region " Header "
			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Drawing.Color.White,
				.Caption = "Template Files"
			}

			' No caption is set here, so the subtitle starts empty.
			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12, False, False),
				.ForeColor = Drawing.Color.Yellow
			}

			' The caption is read once, so it shows the user who was current when this instance
			' was built.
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
				.Caption = "Template Files"
			}
			' This group name is repeated on the add button, each column and the grid, so keep all
			' copies identical when renaming it.
			GridTab.ControlPermissions.SecurityGroup = "Admin"

			' The & makes A the mnemonic key; Height 29 matches the 29 high button row of the
			' header.
			AddTemplateFileButton = New Button With {
				.Caption = "&Add Template File",
				.Name = "AddTemplateFile",
				.Height = 29,
				.IsDataAction = True
			}
			AddTemplateFileButton.ControlPermissions.SecurityGroup = "Admin"

#End Region

#Region " Grid "
			' These six columns get no caption; only COLUMN_ERRORBUTTON gets a width and a pinned
			' position.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.GridColumn)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.GridColumn)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.GridColumn)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.GridColumn)
			' Pinned left at width 21.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.GridColumn, , 21, PinnedColumnPosition.Left)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.GridColumn)

			' The same TEMPLATEFILEID field is passed to the Grid constructor as its key.
			Grid_Columns.TemplateFileID = New GridColumn(DAL.Silos.TemplateFile.Fields.TEMPLATEFILEID, ColumnType.GridKeyColumn)
			' Name, Description, File and Last Updated get 25, 35, 25 and 15 in this argument
			' position, adding up to 100.
			Grid_Columns.TemplateName = New GridColumn(DAL.Silos.TemplateFile.Fields.TEMPLATENAME, ColumnType.GridColumn, "Name", , , PermissionType.ReadOnly, , , , , 25, , , "Admin")
			Grid_Columns.TemplateDesc = New GridColumn(DAL.Silos.TemplateFile.Fields.TEMPLATEDESC, ColumnType.GridColumn, "Description", , , PermissionType.ReadOnly, , , , , 35, , , "Admin")
			Grid_Columns.FileName = New GridColumn(DAL.Silos.TemplateFile.Fields.FILENAME, ColumnType.GridColumn, "File", , , PermissionType.ReadOnly, , , , , 25, , , "Admin")
			Grid_Columns.LastUpdatedText = New GridColumn(DAL.Silos.TemplateFile.Fields.LASTUPDATEDTEXT, ColumnType.GridColumn, "Last Updated", , , PermissionType.ReadOnly, , , , , 15, , , "Admin")
			' The button column has no data field behind it, so its name is the GRID_ constant. It
			' is the only column with full permission, while all data columns are read-only.
			Grid_Columns.DownloadFileButton = New GridColumn(GRID_DOWNLOADFILEBUTTON, ColumnType.ButtonColumn, "Download", 75, PinnedColumnPosition.Right, PermissionType.Full, False, , , , , , , "Admin")
			' Named from a GRID_ constant, like the download column.
			Grid_Columns.ViewFileButton = New GridColumn(GRID_VIEWFILEBUTTON, ColumnType.ButtonColumn, "View File", 75, PinnedColumnPosition.Right, PermissionType.Full, False, , , , , , , "Admin")
			' Unlike the two columns before it, this one uses ColumnType.GridButtonColumn and
			' passes True where they pass False.
			Grid_Columns.EditTemplateFileButton = New GridColumn(GRID_EDITTEMPLATEFILEBUTTON, ColumnType.GridButtonColumn, ">>", 29, PinnedColumnPosition.Right, PermissionType.Full, True, , , , , , , "Admin")

			' Created only after every Grid_Columns property is assigned.
			Grid = New Grid("Grid", GetType(Grid_Columns),
							DAL.Silos.TemplateFile.Fields.TEMPLATEFILEID, PermissionType.Full, , , , , , , "Admin")
#End Region

			' The default key TAB_GRID is also GridTab's Name, so the default resolves to this one
			' tab.
			Tabs = New TabStrip(New List(Of Tab)({GridTab}), TAB_GRID)
			' This is the only use of the stored configuration.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

	End Class

End Namespace
