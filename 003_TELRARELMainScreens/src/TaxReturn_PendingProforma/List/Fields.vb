' Builds every control of a pending proforma list screen in one constructor: header labels, a
' collapsible filter panel, filter inputs with their captions, action buttons, one tab, and a
' grid. The constructor first fills the shared column properties of the nested Grid_Columns
' structure, then builds the Grid from that structure's type and from TAXRETURNID as its key
' field. The tab is created before the TabStrip that wraps it, and the configuration reaches only
' the TabStrip's key handling. The column properties are Shared, so each new Fields instance
' replaces the column objects that all code sees through Grid_Columns.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Namespaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common

Namespace TaxReturn_PendingProforma.List
Public Class Fields
    Implements Interfaces.IFields

    ''' <summary>
    ''' Read in this class only at the end of the constructor, where it is passed to the TabStrip's
    ''' custom key handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Order matters here: GridTab must exist before the TabStrip is built from it, and every
    ''' Grid_Columns property must be assigned before the Grid is constructed from
    ''' GetType(Grid_Columns).
    ''' </summary>
    Sub New(configuration As Configuration)
        _cfg = configuration
        ' The title gets a fixed caption, but the subtitle below gets only font and colour, so any
        ' subtitle text must be set by other code after construction.
        HeaderPanelTitleLabel = New Controls.Labels.Label With {.Font = Helpers.StyleHelper.GetFont(14, False), .ForeColor = Color.White, .Caption = "Pending Proforma TDOs"}
        HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = Helpers.StyleHelper.GetFont(12, False), .ForeColor = Color.Yellow}
        ' The user's display name and role are read once, at construction, so a later change to
        ' the current user does not update this label. AutoSize is off, so the TopRight alignment
        ' places the text inside whatever width the layout gives the label.
        HeaderPanelUserInfoLabel = New Controls.Labels.Label With {.Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = Helpers.StyleHelper.GetFont(8.25, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        ' Two labels with the same "Filters" caption. The second is drawn vertically, which suits
        ' the narrow strip left when the filter panel is collapsed.
        FilterPanelExpandedFilterLabel = New Controls.Labels.Label With {.Caption = "Filters", .Font = Helpers.StyleHelper.GetFont(14, False), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Controls.Labels.Label With {.Caption = "Filters", .Font = Helpers.StyleHelper.GetFont(14, False), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
        ' The "<<" and ">>" buttons are a pair: one collapses the filter panel and the other
        ' expands it. They share the 29-pixel height used by every button in this class.
        FilterPanelCollapseButton = New Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
        ' The ampersand in each caption follows the WinForms convention for marking the access-key
        ' letter, here F for Filter and l for Clear.
        FilterPanelFilterButton = New Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption, so nothing shows until validation text is written to it.
        ' Bold 8-point text in the light yellow given by ARGB (255, 247, 91) stands out against
        ' the white captions of the panel.
        Filter_ValidationLabel = New Controls.Labels.Label With {.Caption = "", .Font = Helpers.StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}
        ' The filter panel labels and every filter input and filter label below get
        ' DesignPermissionType Full. None of the buttons gets a design permission set.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Full
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Full

        ' The tab's Name "Grid" is the same string passed as the second argument to TabStrip,
        ' which ties the strip to this tab.
        GridTab = New Tab With {.Name = "Grid", .Caption = "Pending Proforma TDOs"}
        ' The tab, the Save and Export buttons, every visible data column and the Grid all use
        ' this same security group string. Only the edit-client column uses a different group.
        GridTab.ControlPermissions.SecurityGroup = "CCH Tax Return Import Log"

        ' Cancel and Save both have DefaultTabStop off. Only Save has IsDataAction set True, while
        ' Export sets it False explicitly. Cancel has a Name but Save does not.
        GridCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        GridSaveButton = New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        GridSaveButton.ControlPermissions.SecurityGroup = "CCH Tax Return Import Log"
        ExportReportButton = New Controls.Buttons.Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
        ExportReportButton.ControlPermissions.SecurityGroup = "CCH Tax Return Import Log"

        ' Each filter input is named exactly like its property, has IsFilter True, and is 23
        ' pixels tall, shorter than the 29-pixel buttons.
        TaxYearFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "TaxYearFilterComboBox", .IsFilter = True, .Height = 23}
        TaxYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        ' Each filter input is paired with a label of the same name plus "_Label". The label is
        ' marked IsFilterLabel and uses white text like the rest of the panel.
        TaxYearFilterComboBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Tax Year:"}
        TaxYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
        OfficeIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "OfficeIDFilterComboBox", .IsFilter = True, .Height = 23}
        OfficeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        OfficeIDFilterComboBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client Office:"}
        OfficeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
        ClientStatusIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "ClientStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        ClientStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        ClientStatusIDFilterComboBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client Status:"}
        ClientStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
        TaxContactUIDFilterComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "TaxContactUIDFilterComboBox", .IsFilter = True, .Height = 23}
        TaxContactUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        TaxContactUIDFilterComboBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Tax Contact:"}
        TaxContactUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full
        ' Free-text search is the only filter that is a text box rather than a combo box, and it
        ' uses the non-masked kind, so input is not constrained by a mask.
        DBSearchTextFilterTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Full
        DBSearchTextFilterTextBox_Label = New Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Search:"}
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Full

        ' The first six columns use literal names instead of DAL field constants. All are Hidden
        ' Text columns with no header, no width and no security group, so they hold row state
        ' without being shown.
        Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the other bookkeeping columns, the error button column has a width of 21 and is
        ' pinned Left, even though its permission is Hidden like theirs.
        Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The ID columns take their names from the DAL field constants, so they bind to the list's
        ' data fields. All are Numeric and Hidden, which keeps the keys available on each row
        ' without displaying them.
        Grid_Columns.ClientID = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.CLIENTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientStatusID = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.CLIENTSTATUSID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.OfficeID = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.OFFICEID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TaxContactUID = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.TAXCONTACTUID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Its field constant is also the key field argument of the Grid constructor below, so this
        ' hidden column carries the value that identifies each row.
        Grid_Columns.TaxReturnID = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.TAXRETURNID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.TRAFFICLIGHTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The visible data columns are all ReadOnly and carry the shared security group as their
        ' fourteenth argument. Tax Year is Numeric, 60 pixels wide and right-aligned. Both of its
        ' format strings show a whole number without group separators, so a value of 2023 reads
        ' "2023", not "2,023".
        Grid_Columns.TaxYear = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.TAXYEAR, Controls.Grids.ColumnType.Numeric, "Tax Year", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Import Log", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        ' The eleventh argument is set only on the visible Text columns: 25 here, 16 for Client
        ' ID, 127 for Client Name and 35 for Client Status. The Numeric and DateTime-formatted
        ' columns leave it as Nothing.
        Grid_Columns.OfficeName = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.OFFICENAME, Controls.Grids.ColumnType.Text, "Client Office", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "CCH Tax Return Import Log", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientRef = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.CLIENTREF, Controls.Grids.ColumnType.Text, "Client ID", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 16, Nothing, Nothing, "CCH Tax Return Import Log", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DisplayName = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.DISPLAYNAME, Controls.Grids.ColumnType.Text, "Client Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 127, Nothing, Nothing, "CCH Tax Return Import Log", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The email address comes from the data but is Hidden and has no header, unlike the other
        ' descriptive text columns around it.
        Grid_Columns.EmailAddress = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.EMAILADDRESS, Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientStatusName = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.CLIENTSTATUSNAME, Controls.Grids.ColumnType.Text, "Client Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 35, Nothing, Nothing, "CCH Tax Return Import Log", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Declared as a Text column yet given a date format in both format arguments: two-digit
        ' day, abbreviated month name, four-digit year, then 24-hour hours and minutes. It is 140
        ' pixels wide and centred.
        Grid_Columns.AddedDateTime = New Controls.Grids.GridColumn(DAL.Silos.TaxReturn_ProformaPendingList.Fields.ADDEDDATETIME, Controls.Grids.ColumnType.Text, "Added Date/Time", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Import Log", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' A Button column with a literal name rather than a DAL field, pinned Right at 128 pixels.
        ' It sets the seventh argument True and is the only column in the "Clients Basic Info"
        ' security group.
        Grid_Columns.EditClientButton = New Controls.Grids.GridColumn("GRID_EDITCLIENTBUTTON", Controls.Grids.ColumnType.Button, "Client Details >>", 128, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Full, True, False, False, False, Nothing, Nothing, Nothing, "Clients Basic Info", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The "X" column is also a right-pinned button, 22 pixels wide. It differs from the edit
        ' button by setting the eighth argument True instead of the seventh, and by using the
        ' screen's shared security group.
        Grid_Columns.DeleteButton = New Controls.Grids.GridColumn("GRID_DELETEBUTTON", Controls.Grids.ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Full, False, True, False, False, Nothing, Nothing, Nothing, "CCH Tax Return Import Log", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Built last among the data controls because it receives the Grid_Columns type and the
        ' TAXRETURNID key field. It uses the same security group string as the tab and buttons.
        Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), DAL.Silos.TaxReturn_ProformaPendingList.Fields.TAXRETURNID, PermissionType.Full, False, False, True, False, False, False, "CCH Tax Return Import Log", False, Nothing, Nothing, Nothing, False, False)
        ' The strip wraps a single-tab list, and "Grid" names which tab it refers to; that string
        ' must match GridTab's Name.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' Uses the configuration stored in _cfg, which must therefore be assigned at the top of
        ' the constructor before this call.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Only the three header labels implement IFields members. Every other control property is
    ''' reachable only through this class.
    ''' </summary>
    Property HeaderPanelTitleLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelTitleLabel
    Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
    Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel
    Property FilterPanelClearButton As Controls.Buttons.Button
    Property FilterPanelFilterButton As Controls.Buttons.Button
    Property FilterPanelExpandedFilterLabel As Controls.Labels.Label
    Property FilterPanelCollapsedFilterLabel As Controls.Labels.Label
    Property FilterPanelCollapseButton As Controls.Buttons.Button
    Property FilterPanelExpandButton As Controls.Buttons.Button
    Property Filter_ValidationLabel As Controls.Labels.Label
    ''' <summary>
    ''' The auto-property initializer assigns 5505 before the constructor body runs. The property is
    ''' a nullable Integer, so callers can also set it to Nothing.
    ''' </summary>
    Property AppScreenID As Integer? = 5505
    Property Tabs As TabStrip
    Property GridTab As Tab
    Property GridSaveButton As Controls.Buttons.Button
    Property GridCancelButton As Controls.Buttons.Button
    Property ExportReportButton As Controls.Buttons.Button
    Property TaxYearFilterComboBox As Controls.ComboBoxes.ComboBox
    Property TaxYearFilterComboBox_Label As Controls.Labels.Label
    Property OfficeIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Property OfficeIDFilterComboBox_Label As Controls.Labels.Label
    Property ClientStatusIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Property ClientStatusIDFilterComboBox_Label As Controls.Labels.Label
    Property TaxContactUIDFilterComboBox As Controls.ComboBoxes.ComboBox
    Property TaxContactUIDFilterComboBox_Label As Controls.Labels.Label
    Property DBSearchTextFilterTextBox As Controls.TextBoxes.NonMaskedTextBox
    Property DBSearchTextFilterTextBox_Label As Controls.Labels.Label

    ''' <summary>
    ''' Holds only Shared properties, so it carries no per-instance state. Every Fields constructor
    ''' overwrites all 21 column objects here, which makes the columns built by the most recent
    ''' instance the ones any reader of this structure sees.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
        Public Shared Property ClientID As Controls.Grids.GridColumn
        Public Shared Property ClientStatusID As Controls.Grids.GridColumn
        Public Shared Property OfficeID As Controls.Grids.GridColumn
        Public Shared Property TaxContactUID As Controls.Grids.GridColumn
        Public Shared Property TaxReturnID As Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As Controls.Grids.GridColumn
        Public Shared Property TaxYear As Controls.Grids.GridColumn
        Public Shared Property OfficeName As Controls.Grids.GridColumn
        Public Shared Property ClientRef As Controls.Grids.GridColumn
        Public Shared Property DisplayName As Controls.Grids.GridColumn
        Public Shared Property EmailAddress As Controls.Grids.GridColumn
        Public Shared Property ClientStatusName As Controls.Grids.GridColumn
        Public Shared Property AddedDateTime As Controls.Grids.GridColumn
        Public Shared Property EditClientButton As Controls.Grids.GridColumn
        Public Shared Property DeleteButton As Controls.Grids.GridColumn
    End Structure
    ''' <summary>
    ''' Assigned once in the constructor, after all Grid_Columns properties are filled. It stays
    ''' Nothing only if construction fails before that point.
    ''' </summary>
    Property Grid As Controls.Grids.Grid
End Class
End Namespace
