' Builds every control for a list screen of client extension dates in one constructor: header
' labels, a filter panel that can be expanded or collapsed, filter inputs with their captions, a
' single-tab strip and a grid with its column definitions. Every public control property stays
' Nothing until the constructor assigns it, so callers must construct before reading any of them.
' Column definitions go into shared properties of the nested Grid_Columns class, and the grid
' receives that class by type, so columns are set up before the grid. Access is set per control,
' either by a design permission type or by the "Extensions" security group.
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition


Namespace ClientExtensionType.List

	''' <summary>
	''' Holds the controls as public properties; the constructor wires them and no method here
	''' changes them afterwards.
	''' </summary>
	Public Class Fields
		Implements IFields

#Region "SCREEN FIELDS CONFIGURATION"

		''' <summary>
		''' Kept only so the tab strip can attach its custom key handlers at the end of the
		''' constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration


		''' <summary>
		''' The order matters at the end: every Grid_Columns property is filled before the grid is
		''' built from GetType(Grid_Columns), and GridTab exists before the tab strip wraps it.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration

			HeaderPanelTitleLabel = New Label() With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.Caption = "Client Extension Dates"
			}

			' No caption is given here, unlike the title label, so the subtitle text has to come
			' from elsewhere.
			HeaderPanelSubTitleLabel = New Label() With {
				.Font = StyleHelper.GetFont(12, False, False),
				.ForeColor = Color.Yellow
			}

			' The caption is joined from the current user once, at construction; a display name
			' "A" with role "R" gives "A - R", and later changes to the user are not reflected.
			' With AutoSize off, the text sits in the top-right corner of a fixed-size label.
			HeaderPanelUserInfoLabel = New Label() With {
				.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = StyleHelper.GetFont(8.25F, False, False),
				.ForeColor = Color.White,
				.TextAlignment = ContentAlignment.TopRight
			}
			' The expanded and collapsed states each get their own "Filters" label; they differ
			' only in text orientation.
			FilterPanelExpandedFilterLabel = New Label() With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White
			}

			' Vertical text orientation lets this caption read down the side of the panel in its
			' collapsed state.
			FilterPanelCollapsedFilterLabel = New Label() With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.TextOrientation = Orientation.Vertical
			}

			' The "<<" and ">>" pair gives one button per panel state, and both share the 29-pixel
			' height used by the other panel buttons.
			FilterPanelCollapseButton = New Button() With {
				.Caption = "<<",
				.Height = 29
			}

			FilterPanelExpandButton = New Button() With {
				.Caption = ">>",
				.Height = 29
			}

			' In the WinForms access-key convention, & marks the next letter, so Filter uses F and
			' Clear uses L, leaving C free for "&Cancel" on the grid.
			FilterPanelFilterButton = New Button() With {
				.Caption = "&Filter",
				.Height = 29
			}

			FilterPanelClearButton = New Button() With {
				.Caption = "C&lear",
				.Height = 29
			}

			' Starts with an empty caption in bold 8-point yellow, so it shows no text until a
			' message is assigned.
			Filter_ValidationLabel = New Label() With {
				.Caption = "",
				.Font = StyleHelper.GetFont(8, True, False),
				.ForeColor = Color.FromArgb(255, 247, 91)
			}

			' Both filter captions and the validation label get AllowAccess, while the client
			' selector below gets LockPosition.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess

			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess

			' The tab name "Grid" matches the default tab name passed to the TabStrip at the end
			' of the constructor; rename both together.
			GridTab = New Tab() With {
				.Name = "Grid",
				.Caption = "Client Extension Dates"
			}
			' The same "Extensions" group string is repeated on Save, Export, the grid and every
			' visible column, so a rename has to cover all of them.
			GridTab.ControlPermissions.SecurityGroup = "Extensions"

			' Cancel gets no security group, unlike Save. Both grid buttons have DefaultTabStop
			' off.
			GridCancelButton = New Button() With {
				.Name = "CancelButton",
				.Caption = "&Cancel",
				.Height = 29,
				.DefaultTabStop = False
			}
			' Save is flagged as a data action; the export button below is explicitly flagged
			' False.
			GridSaveButton = New Button() With {
				.IsDataAction = True,
				.Caption = "&Save",
				.Height = 29,
				.DefaultTabStop = False
			}
			GridSaveButton.ControlPermissions.SecurityGroup = "Extensions"

			ExportReportButton = New Button() With {
				.Caption = "E&xport to Excel",
				.Name = "ExportReport",
				.Height = 29,
				.IsDataAction = False
			}
			ExportReportButton.ControlPermissions.SecurityGroup = "Extensions"
			' The client filter is a plain text box instead of a combo box, paired with a ">>"
			' button and a separate nullable ClientID property that the constructor leaves unset.
			ClientIDFilterSelector = New NonMaskedTextBox() With {
				.Name = "ClientIDFilterSelector",
				.IsFilter = True,
				.Height = 23
			}
			' Both the client text box and its caption get LockPosition, while the combo-box
			' filters and their captions below get AllowAccess.
			ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.LockPosition
			ClientIDFilterSelector_Label = New Label() With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Client:"
			}
			ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.LockPosition
			' Unlike the other buttons, this one gets no Name and no Height.
			ClientIDFilterSelector_Button = New Button() With {
				.Caption = ">>"
			}



			' Each combo-box filter follows one pattern: Name equals the property name, IsFilter
			' is set, the height is 23, and a matching caption label has IsFilterLabel set. No
			' items are loaded here.
			TaxYearFilterComboBox = New ComboBox() With {
				.Name = "TaxYearFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			TaxYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
			TaxYearFilterComboBox_Label = New Label() With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Tax Year:"
			}
			TaxYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess


			' Same filter pattern as the tax year box, for tax authority.
			TaxAuthorityIDFilterComboBox = New ComboBox() With {
				.Name = "TaxAuthorityIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			TaxAuthorityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
			TaxAuthorityIDFilterComboBox_Label = New Label() With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Tax Authority:"
			}
			TaxAuthorityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess


			' Same filter pattern, for extension type.
			ExtensionTypeIDFilterComboBox = New ComboBox() With {
				.Name = "ExtensionTypeIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			ExtensionTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
			ExtensionTypeIDFilterComboBox_Label = New Label() With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Extension Type:"
			}
			ExtensionTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess


			' Same filter pattern; its caption covers both contact and coordinator.
			TaxContactUIDFilterComboBox = New ComboBox() With {
				.Name = "TaxContactUIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			TaxContactUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
			TaxContactUIDFilterComboBox_Label = New Label() With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Tax Contact / Coordinator:"
			}
			TaxContactUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess


			' Same filter pattern, for admin.
			AdminUIDFilterComboBox = New ComboBox() With {
				.Name = "AdminUIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			AdminUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
			AdminUIDFilterComboBox_Label = New Label() With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Admin:"
			}
			AdminUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess

			' Same filter pattern and the last filter, for extension status.
			ExtensionStatusIDFilterComboBox = New ComboBox() With {
				.Name = "ExtensionStatusIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}
			ExtensionStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess
			ExtensionStatusIDFilterComboBox_Label = New Label() With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Extension Status:"
			}
			ExtensionStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAccess

			' The first six columns are bookkeeping columns named by literal "COLUMN_" strings
			' instead of field constants. They are all Text type, have no header text and are
			' locked with LockAll.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Among the bookkeeping columns, only this one is pinned left and gets a value of 21
			' in the fourth argument.
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The identifier columns take their names from ClientExtensionType_List.Fields
			' constants, are Number type, have no header text and are LockAll. This is the same
			' pattern as the bookkeeping columns, with different names and type.
			Grid_Columns.AdminUID = New GridColumn(ClientExtensionType_List.Fields.ADMINUID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientExtensionTypeID = New GridColumn(ClientExtensionType_List.Fields.CLIENTEXTENSIONTYPEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientID = New GridColumn(ClientExtensionType_List.Fields.CLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ExtensionStatusID = New GridColumn(ClientExtensionType_List.Fields.EXTENSIONSTATUSID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ExtensionTypeID = New GridColumn(ClientExtensionType_List.Fields.EXTENSIONTYPEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TaxAuthorityID = New GridColumn(ClientExtensionType_List.Fields.TAXAUTHORITYID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TaxContactUID = New GridColumn(ClientExtensionType_List.Fields.TAXCONTACTUID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TrafficLightID = New GridColumn(ClientExtensionType_List.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.LockAll, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Visible columns take header text in the third argument, use LockPosition, and carry
			' the "Extensions" group in the fourteenth argument. Most also set the eleventh
			' argument, for example 16 here and 127 for the client name.
			Grid_Columns.ClientRef = New GridColumn(ClientExtensionType_List.Fields.CLIENTREF, ColumnType.Text, "Client ID", Nothing, PinnedColumnPosition.None, PermissionType.LockPosition, False, False, False, False, 16, Nothing, Nothing, "Extensions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientName = New GridColumn(ClientExtensionType_List.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.LockPosition, False, False, False, False, 127, Nothing, Nothing, "Extensions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The only right-aligned column. Both format patterns print whole numbers without
			' group separators, so 2024 renders as "2024" and 0 as "0".
			Grid_Columns.TaxYear = New GridColumn(ClientExtensionType_List.Fields.TAXYEAR, ColumnType.Number, "Tax Year", 60, PinnedColumnPosition.None, PermissionType.LockPosition, False, False, False, False, Nothing, Nothing, Nothing, "Extensions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
			Grid_Columns.TaxAuthorityName = New GridColumn(ClientExtensionType_List.Fields.TAXAUTHORITYNAME, ColumnType.Text, "Tax Authority", Nothing, PinnedColumnPosition.None, PermissionType.LockPosition, False, False, False, False, 25, Nothing, Nothing, "Extensions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ExtensionTypeName = New GridColumn(ClientExtensionType_List.Fields.EXTENSIONTYPENAME, ColumnType.Text, "Extension Type", Nothing, PinnedColumnPosition.None, PermissionType.LockPosition, False, False, False, False, 25, Nothing, Nothing, "Extensions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Declared as Text but given the date pattern "dd MMM yyyy" twice: a two-digit day, an
			' abbreviated month name that depends on culture, and a four-digit year. It is centred
			' and has a width value of 90.
			Grid_Columns.ExtensionDate = New GridColumn(ClientExtensionType_List.Fields.EXTENSIONDATE, ColumnType.Text, "Extension Date", 90, PinnedColumnPosition.None, PermissionType.LockPosition, False, False, False, False, Nothing, Nothing, Nothing, "Extensions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
			Grid_Columns.ExtensionStatusName = New GridColumn(ClientExtensionType_List.Fields.EXTENSIONSTATUSNAME, ColumnType.Text, "Extension Status", Nothing, PinnedColumnPosition.None, PermissionType.LockPosition, False, False, False, False, 10, Nothing, Nothing, "Extensions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' A Separator-type column with a width value of 5; it divides the main data columns
			' from the added-by and last-updated columns that follow.
			Grid_Columns.PreSeparator113488 = New GridColumn("PreSeparator113488", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.LockPosition, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The added-by and last-updated columns share the same settings, including 26 in the
			' eleventh argument.
			Grid_Columns.AddedText = New GridColumn(ClientExtensionType_List.Fields.ADDEDTEXT, ColumnType.Text, "Added By", Nothing, PinnedColumnPosition.None, PermissionType.LockPosition, False, False, False, False, 26, Nothing, Nothing, "Extensions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.LastUpdatedText = New GridColumn(ClientExtensionType_List.Fields.LASTUPDATEDTEXT, ColumnType.Text, "Last Updated By", Nothing, PinnedColumnPosition.None, PermissionType.LockPosition, False, False, False, False, 26, Nothing, Nothing, "Extensions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Both button columns are pinned right and keep AllowAccess. The edit column sets the
			' seventh argument True, and the delete column sets the eighth instead.
			Grid_Columns.EditClientExtensionTypeButton = New GridColumn("GRID_EDITCLIENTEXTENSIONTYPEBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.AllowAccess, True, False, False, False, Nothing, Nothing, Nothing, "Extensions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.AllowAccess, False, True, False, False, Nothing, Nothing, Nothing, "Extensions", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' The column set is passed as the Grid_Columns type, not as instances. That works only
			' because all of its shared properties were assigned above. The CLIENTEXTENSIONTYPEID
			' field name is the same one used for the ClientExtensionTypeID column.
			Grid = New Grid("Grid", GetType(Grid_Columns), ClientExtensionType_List.Fields.CLIENTEXTENSIONTYPEID, PermissionType.AllowAccess, False, False, True, False, False, False, "Extensions", False, Nothing, Nothing, Nothing, False, False)

			' A strip with the single GridTab; "Grid" matches that tab's Name.
			Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
			' The only use of the stored configuration.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

#End Region

#Region "FIELDS"

#Region "PANEL HEADER FIELDS"

		''' <summary>
		''' Only the three header labels implement IFields members; every other control here is a
		''' plain public property.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "FILTER PANEL FIELDS"

		''' <summary>
		''' Filter panel buttons and labels, all assigned in the constructor.
		''' </summary>
		Public Property FilterPanelClearButton As Button
		Public Property FilterPanelFilterButton As Button

		Public Property FilterPanelExpandedFilterLabel As Label

		Public Property FilterPanelCollapsedFilterLabel As Label

		Public Property FilterPanelCollapseButton As Button

		Public Property FilterPanelExpandButton As Button

		''' <summary>
		''' Holds validation text for the filters; it starts empty.
		''' </summary>
		Public Property Filter_ValidationLabel As Label

#End Region

#End Region

#Region "FILTER FIELDS"

#End Region

#Region "ENTITY-SPECIFIC FIELDS"

		''' <summary>
		''' A nullable screen identifier with a fixed initial value that callers can overwrite.
		''' </summary>
		Public Property AppScreenID As Integer? = 4737
		''' <summary>
		''' Wraps the single grid tab; created last in the constructor.
		''' </summary>
		Public Property Tabs As TabStrip

#Region "GRID TAB FIELDS"

		''' <summary>
		''' Grid tab controls: the tab itself, and Save and Cancel, which are the only buttons with
		''' DefaultTabStop off.
		''' </summary>
		Public Property GridTab As Tab
		Public Property GridSaveButton As Button
		Public Property GridCancelButton As Button


		''' <summary>
		''' Carries the "Extensions" security group and is not a data action.
		''' </summary>
		Public Property ExportReportButton As Button


		Public Property ClientIDFilterSelector As NonMaskedTextBox
		''' <summary>
		''' Not assigned in the constructor, so it starts as Nothing, independent of the text in
		''' ClientIDFilterSelector.
		''' </summary>
		Public Property ClientID As Integer?
		Public Property ClientIDFilterSelector_Button As Button
		Public Property ClientIDFilterSelector_Label As Label


		''' <summary>
		''' Each filter combo box below is paired with its caption label.
		''' </summary>
		Public Property TaxYearFilterComboBox As ComboBox
		Public Property TaxYearFilterComboBox_Label As Label

		Public Property TaxAuthorityIDFilterComboBox As ComboBox
		Public Property TaxAuthorityIDFilterComboBox_Label As Label

		Public Property ExtensionTypeIDFilterComboBox As ComboBox
		Public Property ExtensionTypeIDFilterComboBox_Label As Label

		Public Property TaxContactUIDFilterComboBox As ComboBox
		Public Property TaxContactUIDFilterComboBox_Label As Label

		Public Property AdminUIDFilterComboBox As ComboBox
		Public Property AdminUIDFilterComboBox_Label As Label

		Public Property ExtensionStatusIDFilterComboBox As ComboBox
		Public Property ExtensionStatusIDFilterComboBox_Label As Label


		''' <summary>
		''' Built from the Grid_Columns type after all column definitions are assigned.
		''' </summary>
		Public Property Grid As Grid
		''' <summary>
		''' The column definitions are shared properties, so there is one set for the whole
		''' application, and constructing another Fields instance replaces every column object.
		''' </summary>
		Friend Class Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn

			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			''' <summary>
			''' Identifier columns, all Number type and LockAll.
			''' </summary>
			Public Shared Property AdminUID As GridColumn
			Public Shared Property ClientExtensionTypeID As GridColumn
			Public Shared Property ClientID As GridColumn
			Public Shared Property ExtensionStatusID As GridColumn
			Public Shared Property ExtensionTypeID As GridColumn
			Public Shared Property TaxAuthorityID As GridColumn
			Public Shared Property TaxContactUID As GridColumn
			Public Shared Property TrafficLightID As GridColumn

			''' <summary>
			''' The main visible columns, with header text and LockPosition.
			''' </summary>
			Public Shared Property ClientRef As GridColumn
			Public Shared Property ClientName As GridColumn
			Public Shared Property TaxYear As GridColumn
			Public Shared Property TaxAuthorityName As GridColumn
			Public Shared Property ExtensionTypeName As GridColumn
			Public Shared Property ExtensionDate As GridColumn
			Public Shared Property ExtensionStatusName As GridColumn

			''' <summary>
			''' A separator column followed by the audit text columns, kept under the name shown.
			''' </summary>
			Public Shared Property PreSeparator113488 As GridColumn
			Public Shared Property AddedText As GridColumn
			Public Shared Property LastUpdatedText As GridColumn

			''' <summary>
			''' Row action buttons pinned to the right edge.
			''' </summary>
			Public Shared Property EditClientExtensionTypeButton As GridColumn
			Public Shared Property DeleteButton As GridColumn
		End Class

#End Region

#End Region

	End Class
End Namespace
