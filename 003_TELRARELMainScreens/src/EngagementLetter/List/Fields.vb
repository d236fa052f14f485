' Builds the controls and grid column definitions for the client engagement letter list screen and
' exposes them as properties for the code that lays out and drives the screen. The constructor
' does all the work in one pass. It creates the header labels, then the filter panel labels and
' buttons, the single tab, the filter inputs with their labels, every grid column, and finally the
' grid and the tab strip. Grid columns are held in shared properties of the nested Grid_Columns
' structure, so they must be filled in order, and the grid is handed only that structure's type.
' Permission settings and security group names are attached to each control as it is created
' rather than in a later pass.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Screens.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports Telerik.WinControls.UI
Namespace EngagementLetter.List
''' <summary>
''' Only the three header labels are bound to IFields members through Implements clauses; every
''' other property is a plain public property that callers must reach through this class itself, not
''' through the interface.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Structure"

    ''' <summary>
    ''' Configuration captured at construction and used only once, when the tab strip's custom key
    ''' handlers are set up at the end of the constructor; being ReadOnly, it cannot be swapped
    ''' after that.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Builds everything in a fixed order because later steps read earlier results: the menu items
    ''' of the dropdown column take references to check columns created before it, the grid takes
    ''' the Grid_Columns type only after every shared column is assigned, and the tab strip needs
    ''' both GridTab and the stored configuration.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        ' Assigned first and never changed again in this class, so although the property is
        ' nullable it always holds this value once construction finishes.
        AppScreenID = 4797

        ' Has to be stored before the last step of the constructor, because UseCustomKeyHandlers
        ' receives this field, not the constructor argument.
        _cfg = configuration

        ' Header fonts step down in size from the title at 14 through the subtitle at 12 to the
        ' user line at 8.25, all from StyleHelper.GetFont with both flags off.
        HeaderPanelTitleLabel = New Label() With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Client Engagement Letters"
        }
        ' No caption is set here, so the subtitle stays without text until something else assigns
        ' one.
        HeaderPanelSubTitleLabel = New Label() With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }
        ' The caption is built once from the current user, so the label reads like "<display name>
        ' - <role>"; a later change of user is not reflected unless the caption is set again.
        HeaderPanelUserInfoLabel = New Label() With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25, False, False),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }
        ' Two labels carry the same "Filters" text, one for each state of the filter panel reached
        ' through the collapse and expand buttons.
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters",
                                                                  .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                                              .ForeColor = Color.White}
        ' The collapsed variant differs from the expanded one only by its vertical text
        ' orientation; keep both captions in step when renaming the heading.
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters",
                                                                  .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                                              .ForeColor = Color.White,
                                                                  .TextOrientation = Orientation.Vertical}
        ' The four filter panel buttons share a height of 29 so they line up; the collapse and
        ' expand pair use "<<" and ">>" as their only text.
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' The ampersands follow the WinForms access-key convention, marking F for Filter and L for
        ' Clear so the two keys do not collide.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        ' Unlike the other labels this one passes True as the second font flag and uses size 8;
        ' its colour is set by explicit ARGB values rather than a named colour.
        Filter_ValidationLabel = New Label With {.Caption = "",
                                                                  .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True, False),
                                              .ForeColor = Color.FromArgb(255, 247, 91)}

        ' The filter headings and the validation label all get NoAccess as their design permission
        ' type, the same value used for most filter controls below.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        ' The tab's Name "Grid" must match the selected-tab name passed to the TabStrip
        ' constructor at the end; changing one without the other breaks that link.
        GridTab = New Tab() With {.Name = "Grid", .Caption = "Client Engagement Letters"}
        ' This security group name is the same string used by the grid, most displayed columns and
        ' several menu items, so access to the whole list hangs on one group name.
        GridTab.ControlPermissions.SecurityGroup = "Engagement Letters"

        ' The only filter created with IsRequired set to True, which is why its label alone
        ' carries the trailing asterisk; every filter control is marked IsFilter and given a
        ' height of 23.
        CalendarYearFilterComboBox = New ComboBox() With {
            .Name = "CalendarYearFilterComboBox",
            .IsRequired = True,
            .IsFilter = True,
            .Height = 23
        }
        ' The year combo and its label take NoAccess like the other combo filters; only the client
        ' selector pair differs.
        CalendarYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        ' Every filter label sets IsFilterLabel and white text so it matches the dark filter panel
        ' headings created above.
        CalendarYearFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Engagement Year: *"}
        CalendarYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        ' The client filter is a free text box rather than a combo, paired with its own ">>"
        ' button and label, and unlike the combo filters it is not marked required.
        ClientIDFilterSelector = New NonMaskedTextBox() With {
            .Name = "ClientIDFilterSelector",
            .IsFilter = True,
            .Height = 23
        }
        ' The client selector and its label use ValidationAccess as their design permission type,
        ' where the year, tax contact, admin and status filters all use NoAccess.
        ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ValidationAccess

        ClientIDFilterSelector_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Client:"}
        ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ValidationAccess

        ' This button gets neither a height nor a permission setting, unlike the filter panel
        ' buttons and the filter inputs.
        ClientIDFilterSelector_Button = New Button With {.Caption = ">>"}

        ' Tax contact, admin and status filters follow one pattern: a named combo marked as a
        ' filter with height 23, a white filter label, and NoAccess on both.
        TaxContactUIDFilterComboBox = New ComboBox() With {
            .Name = "TaxContactUIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        TaxContactUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        TaxContactUIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Tax Contact:"}
        TaxContactUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        ' Each control's Name repeats its property name exactly, which keeps the string and the
        ' property in step when either is renamed.
        AdminUIDFilterComboBox = New ComboBox() With {
            .Name = "AdminUIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        AdminUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        AdminUIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Admin:"}
        AdminUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        ' The status filter property carries the same name as the FilterEngagementLetterStatusID
        ' grid column's field, though the two are created independently.
        FilterEngagementLetterStatusIDFilterComboBox = New ComboBox() With {
            .Name = "FilterEngagementLetterStatusIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        FilterEngagementLetterStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        FilterEngagementLetterStatusIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Status:"}
        FilterEngagementLetterStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

        'Grid columns _________________________________________________________________________________________________
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.ShortText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' These internal columns and the one above are short text with Nothing in the third
        ' argument, OptionalAccess permission and no security group, unlike the displayed columns
        ' further down that pass a text and "Engagement Letters".
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.ShortText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.ShortText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.ShortText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The error button column is the only one pinned to the left and one of the few passing a
        ' number, 21, in the fourth argument.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.ShortText, Nothing, 21, PinnedColumnPosition.Left, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.ShortText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        '__________________ ENGAGEMENT LETTER FIELDS
        Grid_Columns.AdminUID = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.AdminUID, ColumnType.LongText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The identifier and flag columns from AdminUID through TrafficLightID take their names
        ' from DAL.Silos.EngagementLetter_List.Fields, so renaming a field there renames the
        ' column here as well.
        Grid_Columns.ClientID = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.ClientID, ColumnType.LongText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.EngagementLetterID = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.EngagementLetterID, ColumnType.LongText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.FilterEngagementLetterStatusID = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.FilterEngagementLetterStatusID, ColumnType.LongText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The check columns IsAcceptable through IsTermsSent must be assigned before
        ' GridDropdownButton is built below, because its menu items capture these column objects;
        ' built later, those items would receive Nothing.
        Grid_Columns.IsAcceptable = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.IsAcceptable, ColumnType.CheckColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotReadyToSend = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.IsNotReadyToSend, ColumnType.CheckColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotRequired = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.IsNotRequired, ColumnType.CheckColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsReadyToSend = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.IsReadyToSend, ColumnType.CheckColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsRequired = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.IsRequired, ColumnType.CheckColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsSendable = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.IsSendable, ColumnType.CheckColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' IsSent is the check column that the Declined menu item is paired with, while
        ' IsAcceptable pairs with Accepted.
        Grid_Columns.IsSent = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.IsSent, ColumnType.CheckColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsTermsSent = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.IsTermsSent, ColumnType.CheckColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' OfficeID, TaxContactUID and TrafficLightID follow the same hidden-column pattern as the
        ' IDs above them, with LongText and no caption.
        Grid_Columns.OfficeID = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.OfficeID, ColumnType.LongText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TaxContactUID = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.TaxContactUID, ColumnType.LongText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.TrafficLightID, ColumnType.LongText, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.OptionalAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        '---------------- EXTERNAL
        Grid_Columns.CalendarYear = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.CalendarYear, ColumnType.LongText, "Engagement" & vbCrLf & "Year", 60, PinnedColumnPosition.None, PermissionType.ValidationAccess, False, False, False, False, Nothing, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
        ' From CalendarYear, just above, onward each column passes a caption, ValidationAccess and
        ' the "Engagement Letters" group. CalendarYear's two formats print a year such as 2024 as
        ' plain digits, with "################0" suppressing group separators and "d0" adding no
        ' padding.
        Grid_Columns.ClientRef = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.ClientRef, ColumnType.ShortText, "Client ID", Nothing, PinnedColumnPosition.None, PermissionType.ValidationAccess, False, False, False, False, 16, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientName = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.ClientName, ColumnType.ShortText, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ValidationAccess, False, False, False, False, 127, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Each of these short-text columns passes a distinct number in the eleventh argument: 16
        ' for the client ID, 127 for the name, 50 for this email, 3 for currency, 14 and 25 for
        ' the fee texts.
        Grid_Columns.ClientEmailAddress = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.ClientEmailAddress, ColumnType.ShortText, "Client Email Address", Nothing, PinnedColumnPosition.None, PermissionType.ValidationAccess, False, False, False, False, 50, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CurrencyCode = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.CurrencyCode, ColumnType.ShortText, "Currency", Nothing, PinnedColumnPosition.None, PermissionType.ValidationAccess, False, False, False, False, 3, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Both fee columns are text fields rather than numeric ones, so no format string or
        ' summary applies to them.
        Grid_Columns.ValidClientPriceText = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.ValidClientPriceText, ColumnType.ShortText, "Valid Service Fees", Nothing, PinnedColumnPosition.None, PermissionType.ValidationAccess, False, False, False, False, 14, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TotalClientFullPriceText = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.TotalClientFullPriceText, ColumnType.ShortText, "Total Service Fee", Nothing, PinnedColumnPosition.None, PermissionType.ValidationAccess, False, False, False, False, 25, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        '_____________TAX CONTACT FIELDS
        Grid_Columns.TaxContactUserDisplayName = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.TaxContactUserDisplayName, ColumnType.ShortText, "Tax Contact", Nothing, PinnedColumnPosition.None, PermissionType.ValidationAccess, False, False, False, False, 152, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The vbCrLf splits the header text over two lines, for example "Tax Contact" above "Email
        ' Address"; several right-side captions below use the same split.
        Grid_Columns.TaxContactEmailAddress = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.TaxContactEmailAddress, ColumnType.ShortText, "Tax Contact" & vbCrLf & "Email Address", Nothing, PinnedColumnPosition.None, PermissionType.ValidationAccess, False, False, False, False, 50, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A check column shown centred with 60 passed as its fourth argument, matching the year
        ' column's value; it is the only centred column apart from the terms date.
        Grid_Columns.TaxContactIsActive = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.TaxContactIsActive, ColumnType.CheckColumn, "Tax Contact" & vbCrLf & "Active?", 60, PinnedColumnPosition.None, PermissionType.ValidationAccess, False, False, False, False, Nothing, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        '_____________ADMIN FIELDS
        Grid_Columns.AdminUserDisplayName = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.AdminUserDisplayName, ColumnType.ShortText, "Admin", Nothing, PinnedColumnPosition.None, PermissionType.ValidationAccess, False, False, False, False, 152, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        '_____________READY TO SEND STATUS
        Grid_Columns.ReadyToSendText = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.ReadyToSendText, ColumnType.ShortText, "Ready To Send", Nothing, PinnedColumnPosition.None, PermissionType.ValidationAccess, False, False, False, False, 26, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The separator opens the block of columns pinned to the right: this separator, SentText,
        ' TermsSentDateTime, EngagementLetterStatusName and GridDropdownButton, which stay
        ' together in that order at the grid's right edge.
        Grid_Columns.PreSeparator115598 = New GridColumn("PreSeparator115598", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ValidationAccess, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        '_____________SENT STATUS
        Grid_Columns.SentText = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.SentText, ColumnType.ShortText, "Engagement Letter" & vbCrLf & "Last Sent", Nothing, PinnedColumnPosition.Right, PermissionType.ValidationAccess, False, False, False, False, 26, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        '_____________TERMS SENT STATUS
        Grid_Columns.TermsSentDateTime = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.TermsSentDateTime, ColumnType.ShortText, "Terms of Business" & vbCrLf & "Last Sent", 140, PinnedColumnPosition.Right, PermissionType.ValidationAccess, False, False, False, False, Nothing, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        '__________________ ENGAGEMENT LETTER FIELDS
        Grid_Columns.EngagementLetterStatusName = New GridColumn(DAL.Silos.EngagementLetter_List.Fields.EngagementLetterStatusName, ColumnType.ShortText, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.ValidationAccess, False, False, False, False, 25, Nothing, Nothing, "Engagement Letters", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The dropdown column is the grid's action menu, with its own "Universal Full Access"
        ' group and NoAccess permission. Each menu item has its own group name. The two navigation
        ' items pass False, False, the currency edit item True, False, and the eight status
        ' actions False, True plus a check column as the last argument. The pairs point at
        ' opposite columns: Ready To Send uses IsNotReadyToSend and its undo IsReadyToSend, Not
        ' Required uses IsRequired and its undo IsNotRequired.
        Grid_Columns.GridDropdownButton = New GridColumn(
                        "GridDropdownButton",
                        ColumnType.DropDownButtonColumn,
                        "View Related >>",
                        100,
                        PinnedColumnPosition.Right,
                        PermissionType.NoAccess,
                        False, False, False, False,
                        Nothing, Nothing, Nothing,
                        "Universal Full Access",
                        ColumnSummaryType.None,
                        Nothing, False, Nothing,
                        ContentAlignment.MiddleLeft,
                        Nothing, Nothing,
                        New List(Of DropDownButtonMenuItem) From {
                            New DropDownButtonMenuItem("GRID_EDITCLIENTBUTTON",
                                                   "Client Details >>",
                                                   Nothing,
                                                   "GridDropdownButton",
                                                   "Clients Basic Info",
                                                   False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                            New DropDownButtonMenuItem("GRID_VIEWCLIENTPRICEBUTTON",
                                                   "Service Fees >>",
                                                   Nothing,
                                                   "GridDropdownButton",
                                                   "Client Service Fees",
                                                   False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                            New DropDownButtonMenuItem("GRID_EDITENGAGEMENTLETTERBUTTON",
                                                   "Edit Engagement Letter Currency >>",
                                                   Nothing,
                                                   "GridDropdownButton",
                                                   "Engagement Letters",
                                                   True, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                            New DropDownButtonMenuItem("GRID_READYTOSENDBUTTON",
                                                   "Ready To Send",
                                                   Nothing,
                                                   "GridDropdownButton",
                                                   "Engagement Letter Ready To Send",
                                                   False, True, DropDownButtonMenuItemType.Standard, Nothing,
                                                   Grid_Columns.IsNotReadyToSend),
                            New DropDownButtonMenuItem("GRID_UNDOREADYTOSENDBUTTON",
                                                   "Undo Ready To Send",
                                                   Nothing,
                                                   "GridDropdownButton",
                                                   "Engagement Letter Ready To Send",
                                                   False, True, DropDownButtonMenuItemType.Standard, Nothing,
                                                   Grid_Columns.IsReadyToSend),
                            New DropDownButtonMenuItem("GRID_NOTREQUIREDBUTTON",
                                                   "Not Required",
                                                   Nothing,
                                                   "GridDropdownButton",
                                                   "Engagement Letter Not Required",
                                                   False, True, DropDownButtonMenuItemType.Standard, Nothing,
                                                   Grid_Columns.IsRequired),
                            New DropDownButtonMenuItem("GRID_UNDONOTREQUIREDBUTTON",
                                                   "Undo Not Required",
                                                   Nothing,
                                                   "GridDropdownButton",
                                                   "Engagement Letter Not Required",
                                                   False, True, DropDownButtonMenuItemType.Standard, Nothing,
                                                   Grid_Columns.IsNotRequired),
                            New DropDownButtonMenuItem("GRID_EMAILENGAGEMENTLETTERBUTTON",
                                                   "Send Engagement Letter",
                                                   Nothing,
                                                   "GridDropdownButton",
                                                   "Engagement Letter Send",
                                                   False, True, DropDownButtonMenuItemType.Standard, Nothing,
                                                   Grid_Columns.IsSendable),
                            New DropDownButtonMenuItem("GRID_ACCEPTEDBUTTON",
                                                   "Accepted",
                                                   Nothing,
                                                   "GridDropdownButton",
                                                   "Engagement Letters",
                                                   False, True, DropDownButtonMenuItemType.Standard, Nothing,
                                                   Grid_Columns.IsAcceptable),
                            New DropDownButtonMenuItem("GRID_DECLINEDBUTTON",
                                                   "Declined",
                                                   Nothing,
                                                   "GridDropdownButton",
                                                   "Engagement Letters",
                                                   False, True, DropDownButtonMenuItemType.Standard, Nothing,
                                                   Grid_Columns.IsSent),
                            New DropDownButtonMenuItem("GRID_RESENDENGAGEMENTLETTERTERMSBUTTON",
                                                   "Resend Terms of Business",
                                                   Nothing,
                                                   "GridDropdownButton",
                                                   "Engagement Letters",
                                                   False, True, DropDownButtonMenuItemType.Standard, Nothing,
                                                   Grid_Columns.IsTermsSent)
                        },
                        Nothing, Nothing, Nothing)

        'Grid _________________________________________________________________________________________________________
        Grid = New Grid("Grid",
                                        GetType(Grid_Columns),
                                        DAL.Silos.EngagementLetter_List.Fields.EngagementLetterID,
                                        PermissionType.NoAccess, False, False, True, False,
                                        False, False, "Engagement Letters", False, Nothing, Nothing, Nothing, False, False)

        ' The tab strip holds the single grid tab and names "Grid" as its selected tab, which must
        ' equal GridTab's Name set earlier.
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
        ' Called last so the strip already holds its tab when the configuration-driven key
        ' handlers are attached; _cfg was stored at the start of the constructor for this call.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' These three are the only properties that satisfy IFields; renaming them needs the interface
    ''' changed as well.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The filter panel buttons and labels below are assigned once in the constructor; replacing
    ''' one later swaps the object but not any permission or font settings given to the old one.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label
    ''' <summary>
    ''' Nullable in type, but the constructor always assigns it before returning.
    ''' </summary>
    Public Property AppScreenID As Integer?
    ''' <summary>
    ''' Built at the very end of the constructor, so it is Nothing while the earlier steps run.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    '___________________ FILTERS
    Public Property CalendarYearFilterComboBox As ComboBox
    ''' <summary>
    ''' Each filter control property is paired with a label property named by adding "_Label", which
    ''' keeps the pairing visible when new filters are added.
    ''' </summary>
    Public Property CalendarYearFilterComboBox_Label As Label
    Public Property ClientIDFilterSelector As NonMaskedTextBox
    ''' <summary>
    ''' A nullable client value separate from the text selector; nothing in this class assigns it,
    ''' so it stays Nothing until other code sets it.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property ClientIDFilterSelector_Button As Button
    Public Property ClientIDFilterSelector_Label As Label
    ''' <summary>
    ''' The three combo filters below have no data source set in this class; only their names,
    ''' filter flag, height and permissions are fixed here.
    ''' </summary>
    Public Property TaxContactUIDFilterComboBox As ComboBox
    Public Property TaxContactUIDFilterComboBox_Label As Label
    Public Property AdminUIDFilterComboBox As ComboBox
    Public Property AdminUIDFilterComboBox_Label As Label
    Public Property FilterEngagementLetterStatusIDFilterComboBox As ComboBox
    Public Property FilterEngagementLetterStatusIDFilterComboBox_Label As Label
    '_______________________________________________________________________________

#End Region

#Region "Grid"

    ''' <summary>
    ''' The columns are Shared properties of a structure, so there is one set for the whole program:
    ''' each new Fields instance reassigns all of them, and any grid already built sees the new
    ''' objects through the type it was given.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The six COLUMN_ properties use literal names in the constructor rather than names from
        ''' the DAL field list, unlike the data columns below them.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        '__________________ ENGAGEMENT LETTER FIELDS
        Public Shared Property AdminUID As GridColumn
        ''' <summary>
        ''' Identifier columns here share names with properties on the outer class, such as
        ''' ClientID, but they are separate GridColumn objects on the structure.
        ''' </summary>
        Public Shared Property ClientID As GridColumn
        Public Shared Property EngagementLetterID As GridColumn
        Public Shared Property FilterEngagementLetterStatusID As GridColumn
        ''' <summary>
        ''' The check columns from IsAcceptable to IsTermsSent are referenced by the dropdown menu
        ''' items, so removing one here also removes the value that a menu item captures.
        ''' </summary>
        Public Shared Property IsAcceptable As GridColumn
        Public Shared Property IsNotReadyToSend As GridColumn
        Public Shared Property IsNotRequired As GridColumn
        Public Shared Property IsReadyToSend As GridColumn
        Public Shared Property IsRequired As GridColumn
        Public Shared Property IsSendable As GridColumn
        Public Shared Property IsSent As GridColumn
        Public Shared Property IsTermsSent As GridColumn
        Public Shared Property OfficeID As GridColumn
        Public Shared Property TaxContactUID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        '---------------- EXTERNAL
        Public Shared Property CalendarYear As GridColumn
        Public Shared Property ClientRef As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property ClientEmailAddress As GridColumn
        Public Shared Property CurrencyCode As GridColumn
        Public Shared Property ValidClientPriceText As GridColumn
        Public Shared Property TotalClientFullPriceText As GridColumn
        '_____________TAX CONTACT FIELDS
        Public Shared Property TaxContactUserDisplayName As GridColumn
        Public Shared Property TaxContactEmailAddress As GridColumn
        Public Shared Property TaxContactIsActive As GridColumn
        '_____________ADMIN FIELDS
        Public Shared Property AdminUserDisplayName As GridColumn
        '_____________READY TO SEND STATUS
        Public Shared Property ReadyToSendText As GridColumn
        ''' <summary>
        ''' A layout column with a literal name rather than a DAL field, the only Separator type in
        ''' the grid.
        ''' </summary>
        Public Shared Property PreSeparator115598 As GridColumn
        '_____________SENT STATUS
        Public Shared Property SentText As GridColumn
        '_____________TERMS SENT STATUS
        Public Shared Property TermsSentDateTime As GridColumn
        '__________________ ENGAGEMENT LETTER FIELDS
        Public Shared Property EngagementLetterStatusName As GridColumn
        ''' <summary>
        ''' Declared last and built last in the constructor, because its menu items refer to the
        ''' check columns declared above it.
        ''' </summary>
        Public Shared Property GridDropdownButton As GridColumn
    End Structure

    ''' <summary>
    ''' Assigned once, after every Grid_Columns property is set, with EngagementLetterID's field
    ''' name and the "Engagement Letters" group; it is Nothing until that point in the constructor.
    ''' </summary>
    Public Property Grid As Grid
#End Region

End Class
End Namespace
