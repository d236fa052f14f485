' Builds the controls for a screen that lists client export log rows and their event log: header
' labels, a filter panel with search, status and date-range inputs, two grids and a two-tab strip.
' All the work happens in the constructor, and nothing else runs afterwards. Each grid's columns
' live in shared properties of a Friend structure, and only the structure's Type is handed to the
' Grid. The columns are therefore class-level state common to every Fields instance, and each new
' Fields replaces them. Columns are created before their grid, HasErrorMessage before the menu
' item that uses it, and both tabs before the TabStrip, whose key handlers are wired last.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Common
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.SplitPanels
Imports RalnoRo.WinForms.Layout.Tabs
Imports TELRAREL.Common.Services
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.RadioButtons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.CheckBoxes

Namespace CCHClientExportLog.Details
''' <summary>
''' Holds the controls as public properties for the hosting screen. Only the three header labels are
''' tied to IFields members through Implements clauses; the rest are reached through this class
''' directly.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields


    ''' <summary>
    ''' Column set for the main grid. Every member is Shared, so one set serves all instances of
    ''' Fields, and each constructor call overwrites them. The Grid built later receives
    ''' GetType(Grid_Columns), not the column objects, so the properties must already hold the
    ''' columns by then.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The six COLUMN_* members are created with literal names, not DAL field constants, and
        ''' every one is PermissionType.Hidden. The same six appear in the event log structure
        ''' below.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ClientExportLogID As GridColumn
        Public Shared Property ClientExportStatusID As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property ErrorMessage As GridColumn
        Public Shared Property HasErrorMessage As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property ClientRef As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property ReadyToSendToCCHText As GridColumn
        Public Shared Property ShortErrorMessage As GridColumn
        Public Shared Property AddedDateTime As GridColumn
        Public Shared Property ClientExportStatusName As GridColumn
        Public Shared Property GridDropdownButton As GridColumn
    End Structure

    ''' <summary>
    ''' Column set for the event log grid, kept in a separate structure so that it has its own
    ''' shared properties. Assigning these never disturbs Grid_Columns, even where member names such
    ''' as TrafficLightID match.
    ''' </summary>
    Friend Structure EventLog_CCHClientExportGrid_Columns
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
        ''' <summary>
        ''' The digits in this name are part of a literal column name, and the constructor uses the
        ''' same literal. Renaming the property does not rename the column.
        ''' </summary>
        Public Shared Property PreSeparator122774 As GridColumn
        Public Shared Property CompositeEventStatusName As GridColumn
        Public Shared Property EditEventLogButton As GridColumn
    End Structure

    ''' <summary>
    ''' These three labels satisfy IFields. Their property names must stay tied to the Implements
    ''' clauses, or the class no longer compiles against the interface.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The filter buttons are only created and captioned here. Any click handling is attached
    ''' outside this class.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label
    ''' <summary>
    ''' Nullable Integer with a fixed default, so every new Fields starts with this value. A caller
    ''' can still overwrite it or set it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5507
    ''' <summary>
    ''' TabStrip over the two tabs below. It is assigned at the end of the constructor, once both
    ''' tabs exist.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property EventLog_CCHClientExportTab As Tab
    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As Label
    Public Property ClientExportStatusIDFilterComboBox As ComboBox
    Public Property ClientExportStatusIDFilterComboBox_Label As Label
    Public Property DateFromFilterDatePicker As DatePicker
    Public Property DateFromFilterDatePicker_Label As Label
    Public Property DateToFilterDatePicker As DatePicker
    Public Property DateToFilterDatePicker_Label As Label
    ''' <summary>
    ''' Main grid, keyed to the export log fields and built from Grid_Columns.
    ''' </summary>
    Public Property Grid As Grid
    ''' <summary>
    ''' Event log grid, built from EventLog_CCHClientExportGrid_Columns.
    ''' </summary>
    Public Property EventLog_CCHClientExportGrid As Grid

    ''' <summary>
    ''' ReadOnly, so it can be set only in the constructor. Within this class it is read only once,
    ''' when the tab key handlers are wired at the end.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Creates every control in dependency order. Header and filter controls come first, then the
    ''' main grid's columns and grid, then the event log grid's columns and grid, and finally the
    ''' TabStrip that groups the tabs.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' The header title is fixed text, white on a 14-point font.
        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "CCH Client Export"
            }
        ' The subtitle gets only a font and colour here. Its caption is left unset in this class.
        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
            }
        ' The caption is read once, at construction: the current user's DisplayName and UserRole
        ' joined by " - ". For example, a name "X" and role "Y" give "X - Y". Later changes to the
        ' user are not reflected.
        HeaderPanelUserInfoLabel = New Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25, False, False),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        ' Both filter labels read "Filters". The collapsed one is drawn vertically, which suits a
        ' narrow, collapsed panel.
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}

        ' "<<" and ">>" are the collapse and expand captions. They share the 29-pixel height used
        ' by the other filter buttons.
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

        ' The & comes before the access key letter under the WinForms mnemonic convention: F for
        ' Filter and l for Clear. Keep these letters distinct if more buttons are added.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

        ' Starts with an empty caption, so it shows nothing until some other code sets text.
        ' Color.FromArgb with three arguments gives an opaque colour from red, green and blue.
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' Raises the design permission of the filter panel labels to Advanced. Each filter control
        ' and its label below get the same setting.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Advanced
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Advanced
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Advanced

        ' The Name "Grid" must match the second argument of the TabStrip constructor at the end.
        ' Renaming the tab without changing that string breaks the link.
        GridTab = New Tab() With {.Name = "Grid", .Caption = "CCH Client Export"}
        ' Both tabs use the same security group string, which also appears as the group argument
        ' on most visible columns and on both grids.
        GridTab.ControlPermissions.SecurityGroup = "CCH Client Export Log"

        EventLog_CCHClientExportTab = New Tab() With {.Name = "EventLog_CCHClientExport", .Caption = "Event Log"}
        EventLog_CCHClientExportTab.ControlPermissions.SecurityGroup = "CCH Client Export Log"

        ' Every filter input is marked IsFilter and 23 pixels high. Each has a matching label
        ' marked IsFilterLabel, following the Control / Control_Label naming pair.
        DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Advanced
        DBSearchTextFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Search:"}
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Advanced

        ' The status combo box gets no items here, so its list must be filled elsewhere before it
        ' is useful.
        ClientExportStatusIDFilterComboBox = New ComboBox With {.Name = "ClientExportStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        ClientExportStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Advanced
        ClientExportStatusIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Export Status:"}
        ClientExportStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Advanced

        ' The bounds are strings with day and month both 01. They therefore read the same whether
        ' parsed day-first, like the "dd/MM/yyyy" display format, or month-first.
        DateFromFilterDatePicker = New DatePicker With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Advanced
        DateFromFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Export Date From:"}
        DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Advanced

        ' Same settings as the From picker. Nothing in this class checks that From is on or before
        ' To.
        DateToFilterDatePicker = New DatePicker With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
        DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Advanced
        DateToFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Export Date To:"}
        DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Advanced

        ' Hidden bookkeeping columns, each built from a literal name with String type and
        ' PermissionType.Hidden.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike its neighbours, this column passes 21 as the fourth argument and is pinned Left.
        ' It is still Hidden.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Hidden data columns are named from the CCHClientExportLog.Fields constants, so the
        ' grid's column names follow those constants rather than the property names here.
        Grid_Columns.ClientExportLogID = New GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.CLIENTEXPORTLOGID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientExportStatusID = New GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.CLIENTEXPORTSTATUSID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientID = New GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.CLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ErrorMessage = New GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.ERRORMESSAGE, ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Typed CheckBox while the other hidden data columns are Number or String. It must be
        ' assigned before the error message menu item is built, because that item reads this
        ' shared property; built any later, it would receive Nothing.
        Grid_Columns.HasErrorMessage = New GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.HASERRORMESSAGE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible columns use PermissionType.Standard, a header caption and the shared security
        ' group string. Each also passes a number in the eleventh position, such as 16 here.
        Grid_Columns.ClientRef = New GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.CLIENTREF, ColumnType.String, "CCH Client ID", Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, 16, Nothing, Nothing, "CCH Client Export Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientName = New GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.CLIENTNAME, ColumnType.String, "Client", Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, 127, Nothing, Nothing, "CCH Client Export Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The header reads "Requested By" although the field constant is READYTOSENDTOCCHTEXT.
        ' Search by the constant, not the caption, when tracing this column.
        Grid_Columns.ReadyToSendToCCHText = New GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.READYTOSENDTOCCHTEXT, ColumnType.String, "Requested By", Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, 26, Nothing, Nothing, "CCH Client Export Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortErrorMessage = New GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.SHORTERRORMESSAGE, ColumnType.String, "Error Message", Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, 103, Nothing, Nothing, "CCH Client Export Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header over two lines, "Export" and "Date/Time". The pattern "dd MMM
        ' yyyy HH:mm" shows a two-digit day, abbreviated month name, four-digit year and 24-hour
        ' time, and it is passed twice. The column is centred and passes 140 as the fourth
        ' argument.
        Grid_Columns.AddedDateTime = New GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.ADDEDDATETIME, ColumnType.String, "Export" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "CCH Client Export Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        Grid_Columns.ClientExportStatusName = New GridColumn(Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.CLIENTEXPORTSTATUSNAME, ColumnType.String, "Export Status", Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, 35, Nothing, Nothing, "CCH Client Export Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Both menu items name "GridDropdownButton" as their fourth argument, the same literal
        ' used as the column name below. Renaming the column needs both items updated too.
        Dim gridDropdownButton_GridEditClientBtn = New DropDownButtonMenuItem("GRID_EDITCLIENTBUTTON", "Client Details >>", Nothing, "GridDropdownButton", "Clients Basic Info", False, False, DropDownButtonMenuItemType.Normal, Nothing, Nothing)
        ' Passes True where the client item passes False. It also takes the HasErrorMessage column
        ' as its last argument, linking this item to that hidden CheckBox column.
        Dim gridDropdownButton_GridShowErrorMessageBtn = New DropDownButtonMenuItem("GRID_SHOWERRORMESSAGEBUTTON", "Error Message >>", Nothing, "GridDropdownButton", "CCH Client Export Log", True, False, DropDownButtonMenuItemType.Normal, Nothing, Grid_Columns.HasErrorMessage)
        ' The drop-down column is pinned Right with Advanced permission under its own security
        ' group. Its item list holds the two menu items just built, in that order.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Advanced, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {gridDropdownButton_GridEditClientBtn, gridDropdownButton_GridShowErrorMessageBtn}, Nothing, Nothing, Nothing)

        ' Built only after every Grid_Columns property is set, since it receives only the
        ' structure's Type. The third argument is the same log ID constant that backs the hidden
        ' ClientExportLogID column.
        Grid = New Grid("Grid", GetType(Grid_Columns), Global.TELRAREL.Common.DAL.Silos.CCHClientExportLog.Fields.CLIENTEXPORTLOGID, PermissionType.Advanced, False, False, True, False, False, False, "CCH Client Export Log", False, Nothing, Nothing, Nothing, False, False)

        ' Same hidden bookkeeping columns as the main grid, but stored in the event log
        ' structure's own shared properties.
        EventLog_CCHClientExportGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_CCHClientExportGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_CCHClientExportGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_CCHClientExportGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_CCHClientExportGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        EventLog_CCHClientExportGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the main grid, these field constants are referenced as
        ' EventLog_CCHClientExport.Fields without the Global.TELRAREL.Common.DAL.Silos prefix.
        EventLog_CCHClientExportGrid_Columns.EventLogID = New GridColumn(EventLog_CCHClientExport.Fields.EVENTLOGID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The event log's TrafficLightID stays hidden, matching the main grid's column of the same
        ' name.
        EventLog_CCHClientExportGrid_Columns.TrafficLightID = New GridColumn(EventLog_CCHClientExport.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The start and end columns share the 140 value, centring and "dd MMM yyyy HH:mm" pattern
        ' of the main grid's export date column.
        EventLog_CCHClientExportGrid_Columns.StartLocalDateTime = New GridColumn(EventLog_CCHClientExport.Fields.STARTLOCALDATETIME, ColumnType.String, "Start Date/Time", 140, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "CCH Client Export Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        EventLog_CCHClientExportGrid_Columns.EndLocalDateTime = New GridColumn(EventLog_CCHClientExport.Fields.ENDLOCALDATETIME, ColumnType.String, "End Date/Time", 140, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "CCH Client Export Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' The "n0" format rounds to whole numbers with group separators, so 1234.6 shows as
        ' "1,235" in a culture using commas. The column is right-aligned under a two-line
        ' "Duration" / "(secs)" header.
        EventLog_CCHClientExportGrid_Columns.EventSeconds = New GridColumn(EventLog_CCHClientExport.Fields.EVENTSECONDS, ColumnType.Number, "Duration" & vbCrLf & "(secs)", 60, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, "CCH Client Export Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' A Separator-type column pinned Right, like the status and button columns after it, with
        ' 5 as the fourth argument.
        EventLog_CCHClientExportGrid_Columns.PreSeparator122774 = New GridColumn("PreSeparator122774", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Event status is pinned Right, so it stays with the separator and the edit button rather
        ' than with the date columns.
        EventLog_CCHClientExportGrid_Columns.CompositeEventStatusName = New GridColumn(EventLog_CCHClientExport.Fields.COMPOSITEEVENTSTATUSNAME, ColumnType.String, "Event Status", Nothing, PinnedColumnPosition.Right, PermissionType.Standard, False, False, False, False, 55, Nothing, Nothing, "CCH Client Export Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only event log column of Button type. Its name is a literal rather than a field
        ' constant. It differs from the others in using Advanced permission, the "System" group,
        ' and True as the seventh argument.
        EventLog_CCHClientExportGrid_Columns.EditEventLogButton = New GridColumn("EVENTLOG_CCHCLIENTEXPORTGRID_EDITEVENTLOGBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Advanced, True, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Built after all its columns are set. The third argument is the EVENTLOGID constant that
        ' also backs the hidden EventLogID column.
        EventLog_CCHClientExportGrid = New Grid("EventLog_CCHClientExportGrid", GetType(EventLog_CCHClientExportGrid_Columns), EventLog_CCHClientExport.Fields.EVENTLOGID, PermissionType.Advanced, False, False, True, False, False, False, "CCH Client Export Log", False, Nothing, Nothing, Nothing, False, False)

        ' Takes both tabs in the list order GridTab then the event log tab. The string "Grid"
        ' matches GridTab's Name.
        Tabs = New TabStrip(New List(Of Tab)({GridTab, EventLog_CCHClientExportTab}), "Grid")
        ' Runs last because it needs the finished TabStrip. It is the only place this class passes
        ' on the stored configuration.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub
End Class
End Namespace
