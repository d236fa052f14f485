' Builds every control and grid-column definition for a screen that lists CCH tax return import
' log rows and the related event log entries; nothing here lays controls out or loads data. One
' constructor creates, in order, the header and filter-panel labels and buttons, two tabs with
' their action buttons, the filter inputs, the column definitions and grid for the import log, the
' column definitions and grid for the event log, and finally the tab strip holding both tabs.
' Column definitions live in Shared properties of two nested structures. Every instance of the
' class therefore writes to the same column properties, and the most recently constructed
' instance's columns are the ones left in place. Several steps read objects assigned earlier in
' the constructor, so the order of steps matters.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.DAL
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Utilities
Imports TELRAREL.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace CCHTaxReturnImportLog.Details
	''' <summary>
	''' Holds the created controls as public properties for the screen code that uses them. Only the
	''' three header labels are tied to the IFields interface; every other member is reached through
	''' this class directly.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Kept for the life of the object. In this class it is read only once, when the tab
		''' strip's custom key handlers are attached at the end of construction.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#Region "Base Fields"
		Public Overloads Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
		Public Overloads Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
		Public Overloads Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

		Public Overloads Property FilterPanelClearButton As Buttons.Button
		Public Overloads Property FilterPanelFilterButton As Buttons.Button
		Public Overloads Property FilterPanelExpandedFilterLabel As Labels.Label
		Public Overloads Property FilterPanelCollapsedFilterLabel As Labels.Label
		Public Overloads Property FilterPanelCollapseButton As Buttons.Button
		Public Overloads Property FilterPanelExpandButton As Buttons.Button

		'Adding a secondary filter label to notify users if there is no data
		Public Overloads Property Filter_ValidationLabel As Labels.Label

		''' <summary>
		''' The initializer runs before the constructor body, so the value is already set when
		''' construction begins. Because the property is nullable, callers may replace it or clear
		''' it to Nothing afterwards.
		''' </summary>
		Public Overloads Property AppScreenID As Integer? = 5503

#End Region

#Region "Overloaded Base Fields"
		''' <summary>
		''' Assigned as the last object in the constructor, after both tabs exist, so it stays
		''' Nothing until construction is nearly complete.
		''' </summary>
		Public Overloads Property Tabs As TabStrip

		Public Overloads Property GridTab As Tab

		Public Overloads Property EventLog_CCHTaxReturnImportTab As Tab

		''' <summary>
		''' Save and Cancel are both created with DefaultTabStop False. Only Save is marked as a
		''' data action and given a security group.
		''' </summary>
		Public Overloads Property GridSaveButton As Buttons.Button

		Public Overloads Property GridCancelButton As Buttons.Button

#End Region

		Public Overloads Property CCHTaxReturnImportButton As Buttons.Button

		Public Overloads Property ExportReportButton As Buttons.Button

#Region "Filter Fields"
		Public Overloads Property CCHImportStatusIDFilterComboBox As ComboBoxes.ComboBox

		Public Overloads Property CCHImportStatusIDFilterComboBox_Label As Labels.Label

		Public Overloads Property DateFromFilterDatePicker As DateTimePickers.DatePicker

		Public Overloads Property DateFromFilterDatePicker_Label As Labels.Label

		Public Overloads Property DateToFilterDatePicker As DateTimePickers.DatePicker

		Public Overloads Property DateToFilterDatePicker_Label As Labels.Label

		Public Overloads Property IsSuppressedFilterCheckBox As CheckBoxes.CheckBox

		Public Overloads Property IsSuppressedFilterCheckBox_Label As Labels.Label

		Public Overloads Property DBSearchTextFilterTextBox As TextBoxes.NonMaskedTextBox

		Public Overloads Property DBSearchTextFilterTextBox_Label As Labels.Label
#End Region

		''' <summary>
		''' Main grid of import log rows, keyed on the TaxReturnImportLogID field. Its columns are
		''' the Shared properties of Grid_Columns.
		''' </summary>
		Public Overloads Property Grid As Grids.Grid

		''' <summary>
		''' The menu items, the IsSuppressed rule link, both grids and the tab strip each read
		''' objects assigned earlier in this method. Moving any of those steps above what it reads
		''' would pass Nothing instead of a column, tab or grid.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration
			HeaderPanelTitleLabel = New Labels.Label With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
				.ForeColor = System.Drawing.Color.White,
				.Caption = "CCH Tax Return Import"}
			' Created without a caption, so any subtitle text has to be set after construction.
			HeaderPanelSubTitleLabel = New Labels.Label With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
				.ForeColor = System.Drawing.Color.Yellow}

			' The caption joins the current user's display name and role with " - ". It is
			' evaluated once here and is not refreshed unless it is set again. AutoSize is off and
			' alignment is top-right, so the text sits at the right of whatever width layout gives
			' the label.
			HeaderPanelUserInfoLabel = New Labels.Label With {
				.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
				.ForeColor = System.Drawing.Color.White,
				.TextAlignment = ContentAlignment.TopRight}

			FilterPanelExpandedFilterLabel = New Labels.Label With {
				.Caption = "Filters",
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
				.ForeColor = System.Drawing.Color.White}
			' Identical to the expanded "Filters" label except for its vertical text orientation.
			FilterPanelCollapsedFilterLabel = New Labels.Label With {
				.Caption = "Filters",
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
				.ForeColor = System.Drawing.Color.White,
				.TextOrientation = System.Windows.Forms.Orientation.Vertical}
			' An ampersand in a caption follows the Windows Forms convention of marking the next
			' letter as the access key. The captions here and below use F, L, C, S, E and X, all
			' distinct, so a new or changed caption should avoid these letters.
			FilterPanelCollapseButton = New Buttons.Button With {.Caption = "<<", .Height = 29}
			FilterPanelExpandButton = New Buttons.Button With {.Caption = ">>", .Height = 29}
			FilterPanelFilterButton = New Buttons.Button With {.Caption = "&Filter", .Height = 29}
			FilterPanelClearButton = New Buttons.Button With {.Caption = "C&lear", .Height = 29}

			'Adding a secondary filter label to notify users if there is no data
			Filter_ValidationLabel = New Labels.Label With {
				.Caption = "",
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
				.ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)}

			' The filter-panel captions and the validation label get Full design permission, as
			' every filter input and filter label does below. The header labels and buttons are
			' left without this setting.
			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Full

			' The name "Grid" is repeated as the last argument of the TabStrip constructor, so
			' renaming one means renaming the other. The group string "CCH Tax Return Import Log"
			' recurs across tabs, buttons, columns, menu items and both grids, and changing it
			' means changing every occurrence.
			GridTab = New Tab With {.Name = "Grid", .Caption = "CCH Tax Return Import"}
			GridTab.ControlPermissions.SecurityGroup = "CCH Tax Return Import Log"

			GridCancelButton = New Buttons.Button With {
				.Name = "CancelButton",
				.Caption = "&Cancel",
				.Height = 29,
				.DefaultTabStop = False}
			GridSaveButton = New Buttons.Button With {
				.IsDataAction = True,
				.Caption = "&Save",
				.Height = 29,
				.DefaultTabStop = False}
			GridSaveButton.ControlPermissions.SecurityGroup = "CCH Tax Return Import Log"

			' The event log tab uses the same security group as the main tab.
			EventLog_CCHTaxReturnImportTab = New Tab With {.Name = "EventLog_CCHTaxReturnImport", .Caption = "Event Log"}
			EventLog_CCHTaxReturnImportTab.ControlPermissions.SecurityGroup = "CCH Tax Return Import Log"

			' Import is marked as a data action and Export is not, although both use the same
			' security group.
			CCHTaxReturnImportButton = New Buttons.Button With {
				.Caption = "Import CCH Tax R&eturns",
				.Name = "CCHTaxReturnImport",
				.Height = 29,
				.IsDataAction = True}
			CCHTaxReturnImportButton.ControlPermissions.SecurityGroup = "CCH Tax Return Import Log"
			ExportReportButton = New Buttons.Button With {
				.Caption = "E&xport to Excel",
				.Name = "ExportReport",
				.Height = 29,
				.IsDataAction = False}
			ExportReportButton.ControlPermissions.SecurityGroup = "CCH Tax Return Import Log"

			' Each filter input is flagged IsFilter and paired with a label flagged IsFilterLabel.
			' The combo box is created with no items; its list has to be filled elsewhere.
			CCHImportStatusIDFilterComboBox = New ComboBoxes.ComboBox With {
				.Name = "CCHImportStatusIDFilterComboBox",
				.IsFilter = True,
				.Height = 23}
			CCHImportStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
			CCHImportStatusIDFilterComboBox_Label = New Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Import Status:"}
			CCHImportStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
			' The display format puts the day first. The bounds are given as strings, and because
			' both the day and the month are 01, they read the same whether parsed day-first or
			' month-first.
			DateFromFilterDatePicker = New DateTimePickers.DatePicker With {
				.Name = "DateFromFilterDatePicker",
				.FormatString = "dd/MM/yyyy",
				.MinValue = "01/01/1900",
				.MaxValue = "01/01/2050",
				.IsFilter = True,
				.Height = 23}
			DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Full
			DateFromFilterDatePicker_Label = New Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Import Date From:"}
			DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
			' Set up exactly like the From picker. Nothing in this class checks that the To date
			' is not earlier than the From date.
			DateToFilterDatePicker = New DateTimePickers.DatePicker With {
				.Name = "DateToFilterDatePicker",
				.FormatString = "dd/MM/yyyy",
				.MinValue = "01/01/1900",
				.MaxValue = "01/01/2050",
				.IsFilter = True,
				.Height = 23}
			DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Full
			DateToFilterDatePicker_Label = New Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Import Date To:"}
			DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
			' No initial checked state is set here, so it starts at the control's own default.
			IsSuppressedFilterCheckBox = New CheckBoxes.CheckBox With {
				.Name = "IsSuppressedFilterCheckBox",
				.IsFilter = True,
				.Height = 23}
			IsSuppressedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Full
			IsSuppressedFilterCheckBox_Label = New Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Suppressed?:"}
			IsSuppressedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
			DBSearchTextFilterTextBox = New TextBoxes.NonMaskedTextBox With {
				.Name = "DBSearchTextFilterTextBox",
				.IsFilter = True,
				.Height = 23}
			DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Full
			DBSearchTextFilterTextBox_Label = New Labels.Label With {
				.IsFilterLabel = True,
				.ForeColor = System.Drawing.Color.White,
				.Caption = "Search:"}
			DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

			' The six COLUMN_ columns use literal names instead of Silos field constants, and they
			' are built identically in both grids. COLUMN_ERRORBUTTON differs from the other five
			' only in passing 21 and PinnedColumnPosition.Left.
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' Data columns take their names from the Silos.CCHTaxReturnImportLog.Fields constants,
			' so column names follow the data layer. The columns from here through TrafficLightID
			' pass no caption and PermissionType.None. CanBeSuppressed is linked below as the rule
			' column of IsSuppressed.
			Grid_Columns.CanBeSuppressed = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.CANBESUPPRESSED, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.CCHImportStatusID = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.CCHIMPORTSTATUSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientID = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' HasClientID and HasErrorMessage are read when the two menu items are built below, so
			' these lines must stay above them.
			Grid_Columns.HasClientID = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.HASCLIENTID, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasErrorMessage = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.HASERRORMESSAGE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TaxReturnImportLogID = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.TAXRETURNIMPORTLOGID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TrafficLightID = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The captioned, ViewOnly columns start here and carry the screen's security group.
			' UserErrorMessage is an exception: it has no caption and uses PermissionType.None.
			Grid_Columns.CCHReturnID = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.CCHRETURNID, ColumnType.Text, "CCH ReturnID", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 25, Nothing, Nothing, "CCH Tax Return Import Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientRef = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.CLIENTREF, ColumnType.Text, "CCH Client ID", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 16, Nothing, Nothing, "CCH Tax Return Import Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The custom pattern "################0" requires at least one digit and adds no group
			' separator, so 2024 displays as "2024" rather than "2,024". The standard "d0" format
			' likewise gives plain digits with no padding.
			Grid_Columns.TaxYear = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.TAXYEAR, ColumnType.Numeric, "Tax Year", 60, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Import Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
			' Typed as Text but given the pattern "dd MMM yyyy HH:mm" twice. The pattern means a
			' two-digit day, an abbreviated month name, a four-digit year and a 24-hour time. The
			' month name depends on the current culture.
			Grid_Columns.AddedDateTime = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.ADDEDDATETIME, ColumnType.Text, "Import Date/Time", 140, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Import Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
			' The short message is the one shown under the "Error Message" caption. The full
			' UserErrorMessage on the next line has no caption.
			Grid_Columns.ShortUserErrorMessage = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.SHORTUSERERRORMESSAGE, ColumnType.Text, "Error Message", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 103, Nothing, Nothing, "CCH Tax Return Import Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.UserErrorMessage = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.USERERRORMESSAGE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.CCHImportStatusName = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.CCHIMPORTSTATUSNAME, ColumnType.Text, "Import Status", Nothing, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, 40, Nothing, Nothing, "CCH Tax Return Import Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The only data column in this grid created with PermissionType.Full instead of
			' ViewOnly or None. The "YesNull" strings are passed in the same two positions where
			' TaxYear and AddedDateTime pass their format patterns.
			Grid_Columns.IsSuppressed = New GridColumn(Silos.CCHTaxReturnImportLog.Fields.ISSUPPRESSED, ColumnType.CheckBox, "Suppress?", 60, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Import Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "YesNull", "YesNull", Nothing)

			' Each item is built from a flag column assigned above; reading those properties
			' before their lines would pass Nothing. Both items pass "GridDropdownButton", the
			' name the column on the next line is given. The items differ in security group: the
			' error message item uses this screen's group, and the client item uses "Clients Basic
			' Info".
			Dim showErrorMessageItem As New DropDownButtonMenuItem("GRID_SHOWERRORMESSAGEBUTTON", "Error Message >>", Nothing, "GridDropdownButton", "CCH Tax Return Import Log", True, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasErrorMessage)
			Dim editClientItem As New DropDownButtonMenuItem("GRID_EDITCLIENTBUTTON", "Client Details >>", Nothing, "GridDropdownButton", "Clients Basic Info", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.HasClientID)
			' The items appear in the list in the order given, error message first and client
			' details second. Unlike the data columns, this column is pinned right and uses the
			' "Universal Full Access" group.
			Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {showErrorMessageItem, editClientItem}, Nothing, Nothing, Nothing)

			' Must follow the creation of both columns. The link holds the CanBeSuppressed object
			' as it stands now, so assigning a new column to Grid_Columns.CanBeSuppressed later
			' would not update IsSuppressed.RuleColumn.
			Grid_Columns.IsSuppressed.RuleColumn = Grid_Columns.CanBeSuppressed

			' The grid receives the column structure as a Type, not as instances, so the columns
			' available to it are whatever Grid_Columns' Shared properties hold. It is keyed on
			' TAXRETURNIMPORTLOGID, the same constant used by the TaxReturnImportLogID column.
			Grid = New Grids.Grid("Grid", GetType(Grid_Columns), Silos.CCHTaxReturnImportLog.Fields.TAXRETURNIMPORTLOGID, PermissionType.Full, False, False, True, False, False, False, "CCH Tax Return Import Log", False, Nothing, Nothing, Nothing, False, False)

			' The same six bookkeeping columns again, built as separate objects in the event log
			' structure, so changing one grid's copy does not affect the other.
			EventLog_CCHTaxReturnImportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			EventLog_CCHTaxReturnImportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			EventLog_CCHTaxReturnImportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			EventLog_CCHTaxReturnImportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			EventLog_CCHTaxReturnImportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			EventLog_CCHTaxReturnImportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' As in the main grid, the ID and TrafficLightID columns pass no caption and
			' PermissionType.None.
			EventLog_CCHTaxReturnImportGrid_Columns.EventLogID = New GridColumn(Silos.EventLog_CCHTaxReturnImport.Fields.EVENTLOGID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			EventLog_CCHTaxReturnImportGrid_Columns.TrafficLightID = New GridColumn(Silos.EventLog_CCHTaxReturnImport.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The start and end times use the same day-first, 24-hour pattern as AddedDateTime.
			EventLog_CCHTaxReturnImportGrid_Columns.StartLocalDateTime = New GridColumn(Silos.EventLog_CCHTaxReturnImport.Fields.STARTLOCALDATETIME, ColumnType.Text, "Start Date/Time", 140, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Import Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
			EventLog_CCHTaxReturnImportGrid_Columns.EndLocalDateTime = New GridColumn(Silos.EventLog_CCHTaxReturnImport.Fields.ENDLOCALDATETIME, ColumnType.Text, "End Date/Time", 140, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Import Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
			' vbCrLf splits the header into "Duration" and "(secs)" on two lines. The format "n0"
			' rounds to a whole number and adds group separators, so 3725.4 displays as "3,725"
			' under a culture that uses commas.
			EventLog_CCHTaxReturnImportGrid_Columns.EventSeconds = New GridColumn(Silos.EventLog_CCHTaxReturnImport.Fields.EVENTSECONDS, ColumnType.Numeric, "Duration" & vbCrLf & "(secs)", 60, PinnedColumnPosition.None, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Import Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			' Passes 5 and PinnedColumnPosition.Right, like the status and button columns that
			' follow it, which are also pinned right.
			EventLog_CCHTaxReturnImportGrid_Columns.PreSeparator122719 = New GridColumn("PreSeparator122719", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ViewOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			EventLog_CCHTaxReturnImportGrid_Columns.CompositeEventStatusName = New GridColumn(Silos.EventLog_CCHTaxReturnImport.Fields.COMPOSITEEVENTSTATUSNAME, ColumnType.Text, "Event Status", Nothing, PinnedColumnPosition.Right, PermissionType.ViewOnly, False, False, False, False, 55, Nothing, Nothing, "CCH Tax Return Import Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			' The column name string differs from the property name. Code that looks columns up by
			' name must use "EVENTLOG_CCHTAXRETURNIMPORTGRID_EDITEVENTLOGBUTTON". It is the only
			' column in either grid with True in the seventh argument, and it uses the "System"
			' group.
			EventLog_CCHTaxReturnImportGrid_Columns.EditEventLogButton = New GridColumn("EVENTLOG_CCHTAXRETURNIMPORTGRID_EDITEVENTLOGBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Full, True, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' Keyed on EVENTLOGID, with the same remaining arguments as the main grid. It is
			' stored in the property declared at the end of the class.
			EventLog_CCHTaxReturnImportGrid = New Grids.Grid("EventLog_CCHTaxReturnImportGrid", GetType(EventLog_CCHTaxReturnImportGrid_Columns), Silos.EventLog_CCHTaxReturnImport.Fields.EVENTLOGID, PermissionType.Full, False, False, True, False, False, False, "CCH Tax Return Import Log", False, Nothing, Nothing, Nothing, False, False)

			' The main tab is listed first and the event log tab second. "Grid" matches
			' GridTab.Name.
			Tabs = New TabStrip(New List(Of Tab)({GridTab, EventLog_CCHTaxReturnImportTab}), "Grid")

			' Must run after Tabs is assigned, otherwise it would be called on Nothing. This is
			' the only place _cfg is used.
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub

#Region "Grid Property"
		''' <summary>
		''' Holds only Shared properties, so it is used as a type handle and never needs an
		''' instance. Every construction of Fields reassigns these properties, replacing the columns
		''' set by any earlier instance.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property CanBeSuppressed As GridColumn
			Public Shared Property CCHImportStatusID As GridColumn
			Public Shared Property ClientID As GridColumn
			Public Shared Property HasClientID As GridColumn
			Public Shared Property HasErrorMessage As GridColumn
			Public Shared Property TaxReturnImportLogID As GridColumn
			Public Shared Property TrafficLightID As GridColumn
			Public Shared Property CCHReturnID As GridColumn
			Public Shared Property ClientRef As GridColumn
			Public Shared Property TaxYear As GridColumn
			Public Shared Property AddedDateTime As GridColumn
			Public Shared Property ShortUserErrorMessage As GridColumn
			Public Shared Property UserErrorMessage As GridColumn
			Public Shared Property CCHImportStatusName As GridColumn
			Public Shared Property IsSuppressed As GridColumn

			''' <summary>
			''' The only column in this structure that carries menu items: the error message and
			''' client details entries.
			''' </summary>
			Public Shared Property GridDropdownButton As GridColumn
		End Structure
#End Region

#Region "Event Log CCH Tax Return Import Grid Property"
		''' <summary>
		''' Follows the same Shared-only pattern for the event log grid, with its own independent
		''' set of column properties.
		''' </summary>
		Friend Structure EventLog_CCHTaxReturnImportGrid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			Public Shared Property EventLogID As GridColumn
			Public Shared Property TrafficLightID As GridColumn
			Public Shared Property StartLocalDateTime As GridColumn
			Public Shared Property EndLocalDateTime As GridColumn
			Public Shared Property EventSeconds As GridColumn
			Public Shared Property PreSeparator122719 As GridColumn
			Public Shared Property CompositeEventStatusName As GridColumn
			Public Shared Property EditEventLogButton As GridColumn
		End Structure
#End Region

		''' <summary>
		''' Declared after the nested structures but assigned in the constructor in the same way as
		''' Grid, so it stays Nothing until construction reaches that step.
		''' </summary>
		Public Overloads Property EventLog_CCHTaxReturnImportGrid As Grids.Grid
	End Class
End Namespace
