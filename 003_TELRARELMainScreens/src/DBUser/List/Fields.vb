' Builds, in one constructor, every control a user-list screen needs and exposes each as a
' property: header labels, a collapsible filter panel with its filter inputs, action buttons, a
' single tab and a data grid. The grid's columns are shared properties on the nested Grid_Columns
' structure. The constructor fills those first and then hands the structure's type to the Grid, so
' the column definitions belong to the process, not to an instance. Most controls also get a
' permission setting, either a design-time hide or a named security group. The stored
' configuration is used only at the end, to wire key handling onto the tab strip.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Enums
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace DBUser.List
    ''' <summary>
    ''' Implements IFields through the three header labels. Every other property is specific to this
    ''' screen, and the shown code sets each one only in the constructor.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept only so the constructor can pass it to Tabs.UseCustomKeyHandlers; nothing else here
        ''' reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        Public Property FilterPanelClearButton As Buttons.Button

        Public Property FilterPanelFilterButton As Buttons.Button

        ''' <summary>
        ''' The two "Filters" labels are separate instances with the same caption. One is laid out
        ''' horizontally and the other vertically, matching the separate collapse and expand
        ''' buttons.
        ''' </summary>
        Public Property FilterPanelExpandedFilterLabel As Label

        Public Property FilterPanelCollapsedFilterLabel As Label

        Public Property FilterPanelCollapseButton As Buttons.Button

        Public Property FilterPanelExpandButton As Buttons.Button

        ''' <summary>
        ''' Starts with an empty caption, so it shows nothing until some caller assigns text.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' Unlike the other properties, this one is set by its initializer, which runs before the
        ''' constructor body. It is declared nullable, so a caller may clear it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4133 'DB User List

        ''' <summary>
        ''' Holds only GridTab, as built at the end of the constructor.
        ''' </summary>
        Public Property Tabs As TabStrip

        Public Property GridTab As Tab

        Public Property AddDBUserButton As Buttons.Button

        Public Property DBUser_PasswordResetRequiredAllButton As Buttons.Button

        Public Property ExportReportButton As Buttons.Button

        ''' <summary>
        ''' Each filter input below is paired with a _Label property holding its caption. Both
        ''' halves of every pair get the same Hide design permission in the constructor.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox

        Public Property DBSearchTextFilterTextBox_Label As Label

        Public Property UserRoleIDFilterComboBox As ComboBox

        Public Property UserRoleIDFilterComboBox_Label As Label

        Public Property FilterTeamRoleIDFilterComboBox As ComboBox

        Public Property FilterTeamRoleIDFilterComboBox_Label As Label

        Public Property FilterTaxAuthorityIDFilterComboBox As ComboBox

        Public Property FilterTaxAuthorityIDFilterComboBox_Label As Label

        Public Property IsCompositeActiveFilterCheckBox As CheckBox

        Public Property IsCompositeActiveFilterCheckBox_Label As Label

        ''' <summary>
        ''' Created after every Grid_Columns property has been assigned.
        ''' </summary>
        Public Property Grid As Grids.Grid

        ''' <summary>
        ''' Order matters in two places. The dropdown column reads three Grid_Columns properties
        ''' that must already be assigned, and the Grid and TabStrip are created only after the
        ''' columns and GridTab exist. Building a second instance rebuilds every control and
        ''' overwrites the shared column definitions.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14!),
                .ForeColor = Color.White,
                .Caption = "Users"
            }

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12!),
                .ForeColor = Color.Yellow
            }

            ' The caption is a snapshot of the current user's display name and role, joined by " -
            ' ", taken when the object is built. It does not follow later changes to the current
            ' user.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " &
                           WFSV.CurrentUser.UserRole, .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25!),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            FilterPanelExpandedFilterLabel = New Label With {
                    .Caption = "Filters",
                    .Font = StyleHelper.GetFont(14!),
                    .ForeColor = Color.White
                    }

            ' Same caption and font as the expanded label but drawn vertically.
            FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14!),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            FilterPanelCollapseButton = New Buttons.Button() With {.Caption = "<<", .Height = 29}

            FilterPanelExpandButton = New Buttons.Button() With {.Caption = ">>", .Height = 29}

            ' In the usual WinForms convention, the "&" in these captions marks the next letter as
            ' the access key, so Alt+F goes with Filter and Alt+L with Clear.
            FilterPanelFilterButton = New Buttons.Button() With {.Caption = "&Filter", .Height = 29}

            FilterPanelClearButton = New Buttons.Button() With {.Caption = "C&lear", .Height = 29}

            ' Bold 8-point text in an opaque yellow sets it apart from the white filter captions.
            Filter_ValidationLabel = New Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8!, True),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' The filter-panel heading labels and the validation label are marked Hide at design
            ' permission level, the same treatment each filter input and filter label receives
            ' below.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hide

            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Hide

            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Hide

            ' The name "Grid" matches the string passed with this tab to the TabStrip constructor
            ' at the end. Keep the two in step when renaming either one.
            GridTab = New Tab() With {.Name = "Grid", .Caption = "Users"}

            GridTab.ControlPermissions.SecurityGroup = "User Admin"

            ' Add and Reset All are flagged as data actions, while Export is not.
            AddDBUserButton = New Buttons.Button() With {.Caption = "&Add User", .Name = "AddDBUser", .Height = 29, .IsDataAction = True}

            AddDBUserButton.ControlPermissions.SecurityGroup = "User Admin"

            DBUser_PasswordResetRequiredAllButton = New Buttons.Button() With {.Caption = "Reset All &Passwords", .Name = "DBUser_PasswordResetRequiredAll", .Height = 29, .IsDataAction = True}

            ' The only control here gated by the "Admin" group; the other buttons, the tab and the
            ' grid use "User Admin".
            DBUser_PasswordResetRequiredAllButton.ControlPermissions.SecurityGroup = "Admin"

            ExportReportButton = New Buttons.Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}

            ExportReportButton.ControlPermissions.SecurityGroup = "User Admin"

            ' Filter inputs carry IsFilter = True and their labels IsFilterLabel = True. All
            ' inputs share a height of 23, against 29 for the buttons.
            DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}

            DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hide

            DBSearchTextFilterTextBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Search:"}

            DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide

            UserRoleIDFilterComboBox = New ComboBox With {.Name = "UserRoleIDFilterComboBox", .IsFilter = True, .Height = 23}

            UserRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hide

            UserRoleIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "TT User Rights:"}

            UserRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide

            FilterTeamRoleIDFilterComboBox = New ComboBox With {.Name = "FilterTeamRoleIDFilterComboBox", .IsFilter = True, .Height = 23}

            FilterTeamRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hide

            FilterTeamRoleIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Team Role:"}

            FilterTeamRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide

            FilterTaxAuthorityIDFilterComboBox = New ComboBox With {.Name = "FilterTaxAuthorityIDFilterComboBox", .IsFilter = True, .Height = 23}

            FilterTaxAuthorityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hide

            FilterTaxAuthorityIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Tax Authority:"}

            FilterTaxAuthorityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide

            IsCompositeActiveFilterCheckBox = New CheckBox With {.Name = "IsCompositeActiveFilterCheckBox", .IsFilter = True, .Height = 23}

            IsCompositeActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hide

            IsCompositeActiveFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Active & Valid Only?:"}

            IsCompositeActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hide

            ' Validity, change, deletion and error columns come first and take no header caption.
            ' Only the error button gets extra arguments: 21 and a left pin.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox)

            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox)

            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox)

            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox)

            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, , 21, PinnedColumnPosition.Left)

            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox)

            ' These columns take their field names from the DBUser_List constants and have no
            ' captions. Three of them, the two CanHave columns and HasDropdown, are passed into
            ' the dropdown column further down, so they must be assigned before it.
            Grid_Columns.CanHaveAdminPasswordReset = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.CANHAVEADMINPASSWORDRESET, ColumnType.Boolean)

            Grid_Columns.CanHaveTwoFactorAuthenticatorEmail = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.CANHAVETWOFACTORAUTHENTICATOREMAIL, ColumnType.Boolean)

            Grid_Columns.DBUserID = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.DBUSERID, ColumnType.IDNumber)

            Grid_Columns.FilterTaxAuthorityID = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.FILTERTAXAUTHORITYID, ColumnType.IDNumber)

            Grid_Columns.FilterTeamRoleID = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.FILTERTEAMROLEID, ColumnType.IDNumber)

            Grid_Columns.HasDropdown = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.HASDROPDOWN, ColumnType.Boolean)

            Grid_Columns.IsCompositeActive = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.ISCOMPOSITEACTIVE, ColumnType.Boolean)

            Grid_Columns.IsWebUser = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.ISWEBUSER, ColumnType.Boolean)

            Grid_Columns.TrafficLightID = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.TRAFFICLIGHTID, ColumnType.IDNumber)

            Grid_Columns.UserRoleID = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.USERROLEID, ColumnType.IDNumber)

            ' Captioned text columns share one pattern: BlankOut as the permission type, "User
            ' Admin" as the security group, and a per-column number in the eleventh position. For
            ' example, Username gets 25, Display Name 152 and Initials 4.
            Grid_Columns.UserName = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.USERNAME, , "Username", , , PermissionType.BlankOut, , , , , 25, , , "User Admin")

            Grid_Columns.DisplayName = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.DISPLAYNAME, , "Display Name", , , PermissionType.BlankOut, , , , , 152, , , "User Admin")

            Grid_Columns.UserInitials = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.USERINITIALS, , "Initials", , , PermissionType.BlankOut, , , , , 4, , , "User Admin")

            Grid_Columns.UserRoleName = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.USERROLENAME, , "TT User Rights", , , PermissionType.BlankOut, , , , , 25, , , "User Admin")

            Grid_Columns.JobTitleName = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.JOBTITLENAME, , "Job Title", , , PermissionType.BlankOut, , , , , 35, , , "User Admin")

            Grid_Columns.UserGroupName = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.USERGROUPNAME, , "Group", , , PermissionType.BlankOut, , , , , 15, , , "User Admin")

            Grid_Columns.LocationName = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.LOCATIONNAME, , "Work Location", , , PermissionType.BlankOut, , , , , 25, , , "User Admin")

            Grid_Columns.EmailAddress = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.EMAILADDRESS, , "Email Address", , , PermissionType.BlankOut, , , , , 50, , , "User Admin")

            ' vbNewLine splits the header over two lines. "n0" is the standard .NET numeric format
            ' with group separators and no decimals, so under an en-US culture a count of 1234
            ' shows as "1,234". It is passed twice, in the 23rd and 24th positions.
            Grid_Columns.AssignedProjectCount = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.ASSIGNEDPROJECTCOUNT, ColumnType.IDNumber, "Projects" & vbNewLine & "Assigned", 60, , PermissionType.BlankOut, , , , , , , , "User Admin", , , , , ContentAlignment.MiddleRight, , , , "n0", "n0")

            ' Boolean flag columns are centred and pass 60 as their fourth argument; later flags
            ' such as Two Factor and Locked follow the same shape.
            Grid_Columns.IsWorkingTodayOrTomorrow = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.ISWORKINGTODAYORTOMORROW, ColumnType.Boolean, "Working Today" & vbNewLine & "or Tomorrow?", 60, , PermissionType.BlankOut, , , , , , , , "User Admin", , , , , ContentAlignment.MiddleCenter)

            ' Date columns pass the custom format "dd MMM yyyy" twice: a two-digit day, an
            ' abbreviated month name and a four-digit year. LastLoginDateTime adds a 24-hour
            ' "HH:mm" time.
            Grid_Columns.NextWorkingDate = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.NEXTWORKINGDATE, , "Next Day" & vbNewLine & "at Work", 90, , PermissionType.BlankOut, , , , , , , , "User Admin", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")

            Grid_Columns.StartDate = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.STARTDATE, , "Start" & vbNewLine & "Date", 90, , PermissionType.BlankOut, , , , , , , , "User Admin", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")

            Grid_Columns.EndDate = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.ENDDATE, , "End" & vbNewLine & "Date", 90, , PermissionType.BlankOut, , , , , , , , "User Admin", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")

            ' The PTIN, EA/CAF and CPA columns follow the text-column pattern, with 9, 12 and 25
            ' in the eleventh position.
            Grid_Columns.PTINNo = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.PTINNO, , "PTIN" & vbNewLine & "Number", , , PermissionType.BlankOut, , , , , 9, , , "User Admin")

            Grid_Columns.CAFNo = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.CAFNO, , "EA/CAF" & vbNewLine & "Number", , , PermissionType.BlankOut, , , , , 12, , , "User Admin")

            Grid_Columns.CPANo = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.CPANO, , "CPA" & vbNewLine & "Number", , , PermissionType.BlankOut, , , , , 25, , , "User Admin")

            Grid_Columns.HasTwoFactor = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.HASTWOFACTOR, ColumnType.Boolean, "Two" & vbNewLine & "Factor?", 60, , PermissionType.BlankOut, , , , , , , , "User Admin", , , , , ContentAlignment.MiddleCenter)

            Grid_Columns.IsAllLocked = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.ISALLLOCKED, ColumnType.Boolean, "Locked?", 60, , PermissionType.BlankOut, , , , , , , , "User Admin", , , , , ContentAlignment.MiddleCenter)

            ' The only data column assigned to the "System" security group instead of "User
            ' Admin".
            Grid_Columns.IsTestSystemUser = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.ISTESTSYSTEMUSER, ColumnType.Boolean, "Test System User?", 60, , PermissionType.BlankOut, , , , , , , , "System", , , , , ContentAlignment.MiddleCenter)

            Grid_Columns.LastLoginDateTime = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.LASTLOGINDATETIME, , "Last Login" & vbNewLine & "Date/Time", 140, , PermissionType.BlankOut, , , , , , , , "User Admin", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm")

            ' The last data column; the two button columns after it are pinned to the right.
            Grid_Columns.UserStatusName = New GridColumn(TELRAREL.Common.DAL.Silos.DBUser_List.Fields.USERSTATUSNAME, , "Status", , , PermissionType.BlankOut, , , , , 50, , , "User Admin")

            ' A row-level button column. It uses PermissionType.Hide rather than the BlankOut of
            ' the data columns, and it passes True in the seventh and eighth positions.
            Grid_Columns.EditDBUserButton = New GridColumn("GRID_EDITDBUSERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Hide, True, True, , , , , , "User Admin")

            ' Each of the two menu items receives a Grid_Columns property as its last argument,
            ' and the column itself receives HasDropdown. These values are read when this
            ' expression is evaluated, so moving the statement above their assignments would pass
            ' Nothing. The column's own group is "Universal Full Access", while each item uses
            ' "User Admin".
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.ButtonDropdown, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Hide, , , , , , , , "Universal Full Access", , , , , , , , New List(Of DropDownButtonMenuItem) From {
                                                                 New DropDownButtonMenuItem("GRID_RESETPASSWORDBUTTON", "Reset Password", , "GridDropdownButton", "User Admin", , True, DropDownButtonMenuItemType.Button, , Grid_Columns.CanHaveAdminPasswordReset),
                                                                 New DropDownButtonMenuItem("GRID_RESENDTWOFACTORSETUPEMAILBUTTON", "Resend Two Factor Authentication Setup", , "GridDropdownButton", "User Admin", , True, DropDownButtonMenuItemType.Button, , Grid_Columns.CanHaveTwoFactorAuthenticatorEmail)}, , , Grid_Columns.HasDropdown)

            ' The grid is given the type Grid_Columns rather than any instance, so any column data
            ' it reads comes from the shared properties filled above. It also receives the
            ' DBUSERID field name, Hide, True in the seventh position and the "User Admin" group.
            Grid = New Grids.Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.DBUser_List.Fields.DBUSERID, PermissionType.Hide, , , True, , , , "User Admin")

            ' A strip with one tab; the "Grid" string matches GridTab.Name.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")

            ' The only use of the configuration passed to the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' Shared properties make these definitions global to the type. Each Fields constructor
        ''' reassigns all of them, replacing the GridColumn objects an earlier instance set. Friend
        ''' limits access to this assembly, and the declaration order here need not match the
        ''' assignment order in the constructor.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' Bookkeeping columns built with literal names rather than DBUser_List field
            ''' constants.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn

            Public Shared Property COLUMN_HASCHANGED As GridColumn

            Public Shared Property COLUMN_ISDELETED As GridColumn

            Public Shared Property COLUMN_ERRORFLAG As GridColumn

            Public Shared Property COLUMN_ERRORBUTTON As GridColumn

            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Read by the dropdown column's menu items, so these must be assigned before
            ''' GridDropdownButton.
            ''' </summary>
            Public Shared Property CanHaveAdminPasswordReset As GridColumn

            Public Shared Property CanHaveTwoFactorAuthenticatorEmail As GridColumn

            Public Shared Property DBUserID As GridColumn

            Public Shared Property FilterTaxAuthorityID As GridColumn

            Public Shared Property FilterTeamRoleID As GridColumn

            ''' <summary>
            ''' Passed as the final argument of GridDropdownButton.
            ''' </summary>
            Public Shared Property HasDropdown As GridColumn

            Public Shared Property IsCompositeActive As GridColumn

            Public Shared Property IsWebUser As GridColumn

            Public Shared Property TrafficLightID As GridColumn

            Public Shared Property UserRoleID As GridColumn

            Public Shared Property UserName As GridColumn

            Public Shared Property DisplayName As GridColumn

            Public Shared Property UserInitials As GridColumn

            Public Shared Property UserRoleName As GridColumn

            Public Shared Property JobTitleName As GridColumn

            Public Shared Property UserGroupName As GridColumn

            Public Shared Property LocationName As GridColumn

            Public Shared Property EmailAddress As GridColumn

            Public Shared Property AssignedProjectCount As GridColumn

            Public Shared Property IsWorkingTodayOrTomorrow As GridColumn

            Public Shared Property NextWorkingDate As GridColumn

            Public Shared Property StartDate As GridColumn

            Public Shared Property EndDate As GridColumn

            Public Shared Property PTINNo As GridColumn

            Public Shared Property CAFNo As GridColumn

            Public Shared Property CPANo As GridColumn

            Public Shared Property HasTwoFactor As GridColumn

            Public Shared Property IsAllLocked As GridColumn

            Public Shared Property IsTestSystemUser As GridColumn

            Public Shared Property LastLoginDateTime As GridColumn

            Public Shared Property UserStatusName As GridColumn

            ''' <summary>
            ''' Button columns, both pinned right and both using PermissionType.Hide.
            ''' </summary>
            Public Shared Property EditDBUserButton As GridColumn

            Public Shared Property GridDropdownButton As GridColumn

        End Structure

    End Class
End Namespace
