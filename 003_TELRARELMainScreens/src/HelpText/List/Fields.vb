' Builds the controls for a help-text list screen: header labels, a collapsible filter panel with
' a screen combo box and a has-help-text check box, and a one-tab strip that holds a grid. The
' constructor creates every control, then assigns each grid column definition to a Shared property
' of the nested Grid_Columns structure, then builds the Grid from GetType(Grid_Columns) and the
' caption ID field name. Because the column definitions are Shared, each new instance replaces the
' definitions that every other instance sees. The tab strip is built last and gets custom key
' handlers from the configuration passed in.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common.DAL
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace HelpText.List
	''' <summary>
	''' Only the three header labels are mapped to IFields members. The filter, tab and grid
	''' properties are plain public properties that are reached through this class's own type.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' The configuration is stored only so the constructor can pass it to
		''' Tabs.UseCustomKeyHandlers. No other member in this class reads it.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' The order of steps matters: every Grid_Columns property is assigned before New Grid
		''' runs. Moving the grid construction earlier would mean some of those Shared properties
		''' are still Nothing when the grid is created.
		''' </summary>
		Public Sub New(ByVal configuration As Configuration)

			_cfg = configuration

			HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Help Text"}
			' The subtitle label is given a font and a colour but no caption, so it starts out
			' blank.
			HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}
			' The caption is joined once, at construction, as display name, " - ", then role. For
			' example, "Pat" and "Editor" give "Pat - Editor". A later change to the current user
			' is not reflected in this label.
			HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

			'Filter Panel
			FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White}
			' The collapsed label uses vertical text orientation. This lets the same "Filters"
			' caption fit the narrow strip shown when the panel is collapsed.
			FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
			FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
			' By the usual WinForms convention, the ampersand marks the access-key letter: F for
			' Filter here and L for Clear on the next button.
			FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
			' The validation label starts with an empty caption and uses a bold 8-point font in a
			' pale yellow colour.
			Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8.0F, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

			' The filter labels and filter controls set DesignPermissionType to None. The grid tab
			' is handled differently and receives a security group instead.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

			'GridTab
			GridTab = New Tab() With {.Name = "Grid", .Caption = "Help Text"}
			' The same security group string is passed again to each visible column, to the edit
			' button column and to the grid itself.
			GridTab.ControlPermissions.SecurityGroup = "TDO Version and Captions"

			' IsFilter is set on both the combo box and the check box. IsFilterLabel is set on
			' their caption labels.
			ScreenIDFilterComboBox = New ComboBox With {.Name = "ScreenIDFilterComboBox", .IsFilter = True, .Height = 23}
			ScreenIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
			ScreenIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Screen:"}
			ScreenIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			HasHelpTextFilterCheckBox = New CheckBox With {.Name = "HasHelpTextFilterCheckBox", .IsFilter = True, .Height = 23}
			HasHelpTextFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			HasHelpTextFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Has Help Text?:"}
			HasHelpTextFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			' The six COLUMN_ entries are Text columns with full permission, no caption and no
			' security group. Of these, only COLUMN_ERRORBUTTON differs: it is pinned left and
			' passes 21 in the fourth position.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' CaptionID, HelpTextID and ScreenID are Hidden columns. Their values stay in the row
			' data but are not shown. CaptionID's field name is also passed to the Grid
			' constructor.
			Grid_Columns.CaptionID = New GridColumn(Silos.HelpText_All.Fields.CAPTIONID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ColumnFullName = New GridColumn(Silos.HelpText_All.Fields.COLUMNFULLNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' HasHelpText is a CheckBox column with no caption and full permission. This makes it
			' unlike the captioned, read-only columns that follow.
			Grid_Columns.HasHelpText = New GridColumn(Silos.HelpText_All.Fields.HASHELPTEXT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HelpTextID = New GridColumn(Silos.HelpText_All.Fields.HELPTEXTID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ScreenID = New GridColumn(Silos.HelpText_All.Fields.SCREENID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Each visible data column from here through IsActive is ReadOnly and carries the
			' shared security group. Each passes a number in the eleventh position, except
			' HasFileRefID and IsActive, which pass 60 in the fourth position instead.
			Grid_Columns.ScreenFullCaption = New GridColumn(Silos.HelpText_All.Fields.SCREENFULLCAPTION, ColumnType.Text, "Web Screen", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "TDO Version and Captions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ColumnName = New GridColumn(Silos.HelpText_All.Fields.COLUMNNAME, ColumnType.Text, "Field Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 128, Nothing, Nothing, "TDO Version and Captions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ShortHelpText = New GridColumn(Silos.HelpText_All.Fields.SHORTHELPTEXT, ColumnType.Text, "Help Text", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "TDO Version and Captions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' HasFileRefID and IsActive are centred CheckBox columns. Every other column in the
			' grid uses MiddleLeft alignment.
			Grid_Columns.HasFileRefID = New GridColumn(Silos.HelpText_All.Fields.HASFILEREFID, ColumnType.CheckBox, "Image?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Version and Captions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.VideoURL = New GridColumn(Silos.HelpText_All.Fields.VIDEOURL, ColumnType.Text, "Vimeo URL", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 255, Nothing, Nothing, "TDO Version and Captions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.IsActive = New GridColumn(Silos.HelpText_All.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "TDO Version and Captions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' This column has the name "GRID_EDITHELPTEXTBUTTON" rather than a field from
			' Silos.HelpText_All.Fields. It is the only column with PermissionType.None and True
			' in the seventh position, and it is pinned to the right edge.
			Grid_Columns.EditHelpTextButton = New GridColumn("GRID_EDITHELPTEXTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "TDO Version and Captions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The grid receives the Grid_Columns type rather than a list of columns. This is why
			' all the Shared column properties above must be assigned first.
			Grid = New Grid("Grid", GetType(Grid_Columns), Silos.HelpText_All.Fields.CAPTIONID, PermissionType.None, False, False, False, False, True, False, "TDO Version and Captions", False, Nothing, Nothing, Nothing, False, False)

			' The strip holds the single GridTab. The second argument repeats that tab's Name,
			' "Grid", so the two must stay the same if the tab is renamed.
			Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
			' This must follow the TabStrip assignment, because it is called on the Tabs instance
			' just created.
			Tabs.UseCustomKeyHandlers(_cfg)

		End Sub

		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
		Public Property FilterPanelClearButton As Button
		Public Property FilterPanelFilterButton As Button
		Public Property FilterPanelExpandedFilterLabel As Label
		Public Property FilterPanelCollapsedFilterLabel As Label
		Public Property FilterPanelCollapseButton As Button
		Public Property FilterPanelExpandButton As Button
		Public Property Filter_ValidationLabel As Label
		''' <summary>
		''' The property initializer sets this nullable value before the constructor body runs.
		''' Callers can still overwrite it or set it to Nothing afterwards.
		''' </summary>
		Public Property AppScreenID As Integer? = 5366
		Public Property Tabs As TabStrip
		Public Property GridTab As Tab
		Public Property ScreenIDFilterComboBox As ComboBox
		Public Property ScreenIDFilterComboBox_Label As Label
		Public Property HasHelpTextFilterCheckBox As CheckBox
		Public Property HasHelpTextFilterCheckBox_Label As Label
		Public Property Grid As Grid
		''' <summary>
		''' These column definitions are Shared and Friend. Every instance of Fields, and any code
		''' in the same assembly, reads and writes the same set, so constructing another Fields
		''' object replaces all of them.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			Public Shared Property CaptionID As GridColumn
			Public Shared Property ColumnFullName As GridColumn

			Public Shared Property HasHelpText As GridColumn
			Public Shared Property HelpTextID As GridColumn

			Public Shared Property ScreenID As GridColumn
			Public Shared Property ScreenFullCaption As GridColumn
			Public Shared Property ColumnName As GridColumn
			Public Shared Property ShortHelpText As GridColumn
			Public Shared Property HasFileRefID As GridColumn
			Public Shared Property VideoURL As GridColumn

			Public Shared Property IsActive As GridColumn

			Public Shared Property EditHelpTextButton As GridColumn
		End Structure
	End Class
End Namespace
