' Builds every control and grid column definition for the Client Service Fees list screen in one
' constructor, and exposes them as properties for the code that lays out and drives the screen.
' Header labels, filter panel controls, filter inputs, action buttons and the single tab are
' created first, each with a caption, font and permission setting. The column definitions are then
' written into the shared properties of the nested Grid_Columns structure. The Grid is built last
' from that structure's type, and the TabStrip holding the tab takes its key handlers from the
' configuration passed in.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.ClientPrice_List
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ClientPrice.List

''' <summary>
''' Implements IFields only for the three header labels; every other control is an ordinary public
''' property, so callers reach those through this concrete type rather than the interface.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Kept from the constructor, where its only use is to hand it to Tabs.UseCustomKeyHandlers
    ''' once the tab strip exists.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The header labels are set once in the constructor; the subtitle gets font and colour there
    ''' but no caption, so any subtitle text has to be written by other code.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label
    ''' <summary>
    ''' The default is applied at construction, and because the property is writable a caller can
    ''' replace it afterwards.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4787
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property AddClientPriceButton As Button
    Public Property ExportReportButton As Button
    Public Property CalendarYearFilterComboBox As ComboBox
    Public Property CalendarYearFilterComboBox_Label As Label
    Public Property ClientIDFilterSelector As NonMaskedTextBox
    ''' <summary>
    ''' A plain nullable value that starts as Nothing; nothing in this file connects it to
    ''' ClientIDFilterSelector, so whatever keeps them in step lives outside this constructor.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property ClientIDFilterSelector_Button As Button
    Public Property ClientIDFilterSelector_Label As Label
    Public Property ProjectTypeIDFilterComboBox As ComboBox
    Public Property ProjectTypeIDFilterComboBox_Label As Label
    Public Property TaxContactUIDFilterComboBox As ComboBox
    Public Property TaxContactUIDFilterComboBox_Label As Label
    Public Property OfficeIDFilterComboBox As ComboBox
    Public Property OfficeIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Created last in the constructor, after every Grid_Columns property has been assigned, so the
    ''' type it receives already carries all the column definitions.
    ''' </summary>
    Public Property Grid As Grid

    ''' <summary>
    ''' Runs straight through with no branches. Its order matters in one place: the column
    ''' properties must be filled before the Grid is constructed, and the Tab must exist before the
    ''' TabStrip that wraps it.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title and the grid tab share the caption "Client Service Fees", which is also the
        ' security group string used throughout the file.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Client Service Fees"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' Reads the current user once, at construction, so a later change of user is not reflected
        ' here; a user with display name A and role B is shown as "A - B". With AutoSize off, the
        ' text keeps a fixed box and TopRight pins it to that box's upper right corner.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, _
                                                   .AutoSize = False, .Font = StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
        ' The expanded and collapsed filter labels carry the same caption; the collapsed one is
        ' rotated vertical, presumably to fit a narrow collapsed panel strip.
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' The collapse and expand buttons, like the Filter and Clear buttons, share a height of
        ' 29, the same height the Add and Export buttons use further down.
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' In WinForms captions the character after & usually marks the access key; here that gives
        ' F for Filter, L for Clear, A for Add and X for Export, and none of them clash.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        ' The validation label uses a bold 8 point font and an explicit RGB colour, not a named
        ' colour like the other labels.
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' These three filter panel labels are set to HideControl as their design permission type,
        ' the same setting most of the filter inputs below use.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.HideControl
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.HideControl
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.HideControl

        ' The Name "Grid" here is repeated as the second argument when the TabStrip is built, so
        ' renaming one means renaming the other.
        GridTab = New Tab With {.Name = "Grid", .Caption = "Client Service Fees"}
        ' Puts the tab in the same security group as the grid, the action buttons and every
        ' visible data column, so all of them answer to one permission grouping.
        GridTab.ControlPermissions.SecurityGroup = "Client Service Fees"

        ' The Add button is flagged as a data action (IsDataAction True), while the Export button
        ' is not; otherwise the two are set up the same way.
        AddClientPriceButton = New Button With {.Caption = "&Add Client Service Fee", .Name = "AddClientPrice", .Height = 29, .IsDataAction = True}
        AddClientPriceButton.ControlPermissions.SecurityGroup = "Client Service Fees"
        ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
        ExportReportButton.ControlPermissions.SecurityGroup = "Client Service Fees"

        ' Each filter input is marked IsFilter and its label IsFilterLabel, so code that walks the
        ' filter panel can pick them out. Each gets a Name ending in FilterComboBox or
        ' FilterSelector.
        CalendarYearFilterComboBox = New ComboBox With {.Name = "CalendarYearFilterComboBox", .IsFilter = True, .Height = 23}
        CalendarYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl
        CalendarYearFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Engagement Year:"}
        CalendarYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideControl

        ' The client filter is a free-text box paired with a ">>" button, not a combo box like the
        ' other four filters.
        ClientIDFilterSelector = New NonMaskedTextBox With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
        ' The client filter and its label use AllowAllUsersToView, whereas the year, project type,
        ' tax contact and office filters use HideControl; this is the one filter pair whose
        ' permission differs.
        ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.AllowAllUsersToView
        ClientIDFilterSelector_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client:"}
        ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.AllowAllUsersToView
        ' The ">>" button gets no Name, height or permission setting, unlike every other button
        ' created in this constructor.
        ClientIDFilterSelector_Button = New Button With {.Caption = ">>"}

        ' The project type, tax contact and office filters repeat one pattern: a named combo box
        ' of height 23 marked IsFilter, plus a white label marked IsFilterLabel, with both
        ' controls set to HideControl.
        ProjectTypeIDFilterComboBox = New ComboBox With {.Name = "ProjectTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        ProjectTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl
        ProjectTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Project Type:"}
        ProjectTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideControl

        TaxContactUIDFilterComboBox = New ComboBox With {.Name = "TaxContactUIDFilterComboBox", .IsFilter = True, .Height = 23}
        TaxContactUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl
        TaxContactUIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Tax Contact:"}
        TaxContactUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideControl

        OfficeIDFilterComboBox = New ComboBox With {.Name = "OfficeIDFilterComboBox", .IsFilter = True, .Height = 23}
        OfficeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideControl
        OfficeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Office:"}
        OfficeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideControl

        ' The six COLUMN_ bookkeeping columns share one shape: non-numeric text, AlwaysHidden, no
        ' caption, and default alignment. They are named by literal strings rather than by the DAL
        ' field constants used by the data columns.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.NonNumericText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.NonNumericText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.NonNumericText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.NonNumericText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only bookkeeping column that is pinned left and given a fourth-argument
        ' value (21); the other five leave both unset.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.NonNumericText, Nothing, 21, PinnedColumnPosition.Left, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.NonNumericText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' ClientPrice_List.Fields is the DAL type from the imported namespace, spelled out in full
        ' so it is not confused with this class, which is also named Fields. Its constants give
        ' the field names that each data column binds to.
        Grid_Columns.ClientID = New GridColumn(ClientPrice_List.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The same CLIENTPRICEID constant is passed to the Grid constructor below, so this hidden
        ' column and the grid refer to one field.
        Grid_Columns.ClientPriceID = New GridColumn(ClientPrice_List.Fields.CLIENTPRICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.OfficeID = New GridColumn(ClientPrice_List.Fields.OFFICEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PrevTaxYearFrom = New GridColumn(ClientPrice_List.Fields.PREVTAXYEARFROM, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProjectTypeID = New GridColumn(ClientPrice_List.Fields.PROJECTTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TaxContactUID = New GridColumn(ClientPrice_List.Fields.TAXCONTACTUID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TaxYearFrom = New GridColumn(ClientPrice_List.Fields.TAXYEARFROM, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The eight hidden ID and year columns from ClientID to TrafficLightID are Numeric and
        ' AlwaysHidden. They carry values for other code to read from a row, but users never see
        ' them.
        Grid_Columns.TrafficLightID = New GridColumn(ClientPrice_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        'Data Columns
        Grid_Columns.CalendarYear = New GridColumn(ClientPrice_List.Fields.CALENDARYEAR, ColumnType.Numeric, "Engagement" & vbCrLf & "Year", 60, PinnedColumnPosition.Left, PermissionType.AllowAllUsersToView, False, False, False, False, Nothing, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        ' The left-pinned block is the Engagement Year column, Client ID, Client and a 5-wide
        ' separator. Text columns like these put a number in the eleventh argument (16 here, 127
        ' for Client), where numeric columns pass Nothing.
        Grid_Columns.ClientRef = New GridColumn(ClientPrice_List.Fields.CLIENTREF, ColumnType.NonNumericText, "Client ID", Nothing, PinnedColumnPosition.Left, PermissionType.AllowAllUsersToView, False, False, False, False, 16, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientName = New GridColumn(ClientPrice_List.Fields.CLIENTNAME, ColumnType.NonNumericText, "Client", Nothing, PinnedColumnPosition.Left, PermissionType.AllowAllUsersToView, False, False, False, False, 127, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Separator columns use ColumnType.Separator with a literal name, no caption and a
        ' fourth-argument value of 5. Their pinned position matches the block they close off or
        ' open.
        Grid_Columns.PostSeparator115321 = New GridColumn("PostSeparator115321", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.AllowAllUsersToView, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Columns with PinnedColumnPosition.None make up the middle section, which lies between
        ' the left-pinned client columns and the right-pinned fee and status block.
        Grid_Columns.ProjectTypeCode = New GridColumn(ClientPrice_List.Fields.PROJECTTYPECODE, ColumnType.NonNumericText, "Project Type", Nothing, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, 25, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TaxContactUserDisplayName = New GridColumn(ClientPrice_List.Fields.TAXCONTACTUSERDISPLAYNAME, ColumnType.NonNumericText, "Tax Contact", Nothing, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, 152, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.OfficeName = New GridColumn(ClientPrice_List.Fields.OFFICENAME, ColumnType.NonNumericText, "Office", Nothing, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, 25, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the header caption into two lines, in this case "Expected" over
        ' "Complexity"; several later columns use the same trick.
        Grid_Columns.ProjectComplexityName = New GridColumn(ClientPrice_List.Fields.PROJECTCOMPLEXITYNAME, ColumnType.NonNumericText, "Expected" & vbCrLf & "Complexity", Nothing, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, 15, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TaxYearText = New GridColumn(ClientPrice_List.Fields.TAXYEARTEXT, ColumnType.NonNumericText, "Tax Year", Nothing, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, 11, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Quantity columns are Numeric, right aligned and pass "n0" in both of the last two format
        ' slots. In .NET "n0" shows a group-separated whole number, so 1234 shows as "1,234" under
        ' an en-US culture.
        Grid_Columns.FormQty = New GridColumn(ClientPrice_List.Fields.FORMQTY, ColumnType.Numeric, "Expected" & vbCrLf & "Form Qty", 60, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, Nothing, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.PreSeparator115411 = New GridColumn("PreSeparator115411", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The fee amounts arrive as text columns ending in Text, not Numeric ones, yet they are
        ' right aligned like numbers. The numeric formats in this file never apply to them.
        Grid_Columns.PrevYearClientPriceText = New GridColumn(ClientPrice_List.Fields.PREVYEARCLIENTPRICETEXT, ColumnType.NonNumericText, "Previous Year" & vbCrLf & "Project Fee", Nothing, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, 25, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PrevYearClientFullPriceText = New GridColumn(ClientPrice_List.Fields.PREVYEARCLIENTFULLPRICETEXT, ColumnType.NonNumericText, "Previous Year" & vbCrLf & "Total Fee", Nothing, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, 25, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PreSeparator115410 = New GridColumn("PreSeparator115410", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StandardPriceText = New GridColumn(ClientPrice_List.Fields.STANDARDPRICETEXT, ColumnType.NonNumericText, "Standard" & vbCrLf & "Project Fee", Nothing, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, 25, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StandardFullPriceText = New GridColumn(ClientPrice_List.Fields.STANDARDFULLPRICETEXT, ColumnType.NonNumericText, "Total" & vbCrLf & "Standard Fee", Nothing, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, 25, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' "p1" is the standard .NET percent format: the stored value is multiplied by 100 and
        ' shown with one decimal, so 0.125 shows as about 12.5 % (exact spacing and symbol depend
        ' on culture). This is the only column given a percent format.
        Grid_Columns.ClientPricePercent = New GridColumn(ClientPrice_List.Fields.CLIENTPRICEPERCENT, ColumnType.Numeric, "Client Fee" & vbCrLf & "Discount %", 90, PinnedColumnPosition.None, PermissionType.AllowAllUsersToView, False, False, False, False, Nothing, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
        ' This separator opens the right-pinned block. The client fee, quantity, total fee and
        ' status columns, and the two button columns, stay fixed on the right while the middle
        ' section scrolls.
        Grid_Columns.PreSeparator115406 = New GridColumn("PreSeparator115406", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.AllowAllUsersToView, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientPriceText = New GridColumn(ClientPrice_List.Fields.CLIENTPRICETEXT, ColumnType.NonNumericText, "Client" & vbCrLf & "Project Fee", Nothing, PinnedColumnPosition.Right, PermissionType.AllowAllUsersToView, False, False, False, False, 25, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' ItemQty follows the FormQty pattern: Numeric, width 60, right aligned, "n0" formatted.
        ' Unlike FormQty it is pinned right, next to the client fee columns.
        Grid_Columns.ItemQty = New GridColumn(ClientPrice_List.Fields.ITEMQTY, ColumnType.Numeric, "Qty", 60, PinnedColumnPosition.Right, PermissionType.AllowAllUsersToView, False, False, False, False, Nothing, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.ClientFullPriceText = New GridColumn(ClientPrice_List.Fields.CLIENTFULLPRICETEXT, ColumnType.NonNumericText, "Total" & vbCrLf & "Client Fee", Nothing, PinnedColumnPosition.Right, PermissionType.AllowAllUsersToView, False, False, False, False, 25, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Status is the last data column. It is left aligned like the other descriptive text
        ' columns and set to AllowAllUsersToView, as all the data columns are.
        Grid_Columns.EngagementLetterStatusName = New GridColumn(ClientPrice_List.Fields.ENGAGEMENTLETTERSTATUSNAME, ColumnType.NonNumericText, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.AllowAllUsersToView, False, False, False, False, 25, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        'Button Columns
        Grid_Columns.EditClientPriceButton = New GridColumn("GRID_EDITCLIENTPRICEBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.HideControl, True, False, False, False, Nothing, Nothing, Nothing, "Client Service Fees", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The dropdown column is governed by "Universal Full Access" rather than "Client Service
        ' Fees". Each menu item below carries its own group string, and the two project entries
        ' share "All Projects". Every item names "GridDropdownButton" as its fourth argument,
        ' which matches the column's own name, so renaming the column means updating each item.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.HideControl, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, _
            New List(Of DropDownButtonMenuItem) From {
                New DropDownButtonMenuItem("GRID_VIEWENGAGEMENTLETTERBUTTON", "Engagement Letter >>", Nothing, "GridDropdownButton", "Engagement Letters", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                New DropDownButtonMenuItem("GRID_EDITCLIENTBUTTON", "Client Details >>", Nothing, "GridDropdownButton", "Clients Basic Info", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                New DropDownButtonMenuItem("GRID_VIEWPROJECTBUTTON", "Projects >>", Nothing, "GridDropdownButton", "All Projects", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                New DropDownButtonMenuItem("GRID_VIEWPREVYEARPROJECTBUTTON", "Previous Year Projects >>", Nothing, "GridDropdownButton", "All Projects", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
            }, Nothing, Nothing, Nothing)

        ' Receives the Grid_Columns type, not a list of columns, plus the CLIENTPRICEID field name
        ' and the shared "Client Service Fees" group. The other arguments are flags and Nothing
        ' placeholders that this file sets only by position.
        Grid = New Grid("Grid", GetType(Grid_Columns), ClientPrice_List.Fields.CLIENTPRICEID, PermissionType.HideControl, False, False, True, False, False, False, "Client Service Fees", False, Nothing, Nothing, Nothing, False, False)
        ' The tab strip holds the single grid tab and refers to it by the Name "Grid" given when
        ' the tab was created.
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
        ' The configuration stored in _cfg is used only here, so the tab strip must exist before
        ' this call.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' Every member is Shared, so the structure is never instanced for its data. Each new Fields
    ''' object overwrites these same properties, and any other code reading Grid_Columns sees the
    ''' most recent definitions.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' Property order here follows the assignment order in the constructor. If the Grid takes
        ''' its layout from this type, reordering these declarations is the place to check first
        ''' when columns move.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property ClientPriceID As GridColumn
        Public Shared Property OfficeID As GridColumn
        Public Shared Property PrevTaxYearFrom As GridColumn
        Public Shared Property ProjectTypeID As GridColumn
        Public Shared Property TaxContactUID As GridColumn
        Public Shared Property TaxYearFrom As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property CalendarYear As GridColumn
        Public Shared Property ClientRef As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property PostSeparator115321 As GridColumn
        Public Shared Property ProjectTypeCode As GridColumn
        Public Shared Property TaxContactUserDisplayName As GridColumn
        Public Shared Property OfficeName As GridColumn
        Public Shared Property ProjectComplexityName As GridColumn
        Public Shared Property TaxYearText As GridColumn
        Public Shared Property FormQty As GridColumn
        Public Shared Property PreSeparator115411 As GridColumn
        Public Shared Property PrevYearClientPriceText As GridColumn
        Public Shared Property PrevYearClientFullPriceText As GridColumn
        Public Shared Property PreSeparator115410 As GridColumn
        Public Shared Property StandardPriceText As GridColumn
        Public Shared Property StandardFullPriceText As GridColumn
        Public Shared Property ClientPricePercent As GridColumn
        Public Shared Property PreSeparator115406 As GridColumn
        Public Shared Property ClientPriceText As GridColumn
        Public Shared Property ItemQty As GridColumn
        Public Shared Property ClientFullPriceText As GridColumn
        Public Shared Property EngagementLetterStatusName As GridColumn
        ''' <summary>
        ''' The edit button column is the only column that passes True in the seventh argument of
        ''' its GridColumn constructor; like the dropdown column it is pinned right and set to
        ''' HideControl.
        ''' </summary>
        Public Shared Property EditClientPriceButton As GridColumn
        Public Shared Property GridDropdownButton As GridColumn
    End Structure
End Class

End Namespace
