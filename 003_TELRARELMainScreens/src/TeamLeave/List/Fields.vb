' Builds every control of a team-leave list screen in one constructor: header labels, a filter
' panel with collapse and expand buttons, nine filter inputs with captions, an add button, a tab,
' and a grid whose column definitions live in the shared properties of the nested Grid_Columns
' structure. The constructor writes the hidden backing fields of the auto-implemented properties,
' so callers read the finished controls through those properties once New returns. Order matters:
' the approval columns exist before the menu items that reference them, all columns before the
' Grid, and the tab before the TabStrip. Because the columns are Shared, each new instance
' replaces those seen by earlier ones.
Imports TELRAREL.Common.DAL
Imports RalnoRo.WinForms.Common
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace TeamLeave.List

    ''' <summary>
    ''' Only the three header labels are tied to IFields by Implements clauses below. The filter,
    ''' tab, button and grid properties are public members of this class alone, so code holding only
    ''' an IFields reference cannot reach them.
    ''' </summary>
    Public Class Fields

        Implements IFields


        ''' <summary>
        ''' Kept only to pass to the tab strip's key-handler setup at the end of the constructor;
        ''' nothing else in this class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


        ''' <summary>
        ''' Each control is created and configured (font, caption, permissions) in one pass here,
        ''' and several later steps read objects made earlier in this method. Apart from
        ''' AppScreenID, which has an initializer, no property holds a value until this body has
        ''' run.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            ' Assigning _HeaderPanelTitleLabel sets the auto-implemented HeaderPanelTitleLabel
            ' property, because VB gives the hidden backing field a leading underscore; every
            ' underscore assignment in this constructor works the same way. The subtitle label on
            ' the next line gets a font and colour but no caption here.
            _HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Team Leave"}
            _HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is built once from the current user's display name and role joined by "
            ' - ", so a name A with role B shows "A - B". It is not rebuilt if the current user
            ' changes while this instance lives.
            _HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            'Default Filter Panel SubLabel
            _FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' Carries the same "Filters" text as the expanded label but drawn vertically; the <<
            ' and >> buttons created next are the matching collapse and expand controls.
            _FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            _FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            _FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            ' The ampersands follow the WinForms access-key convention, and the Filter, Clear and
            ' Add Leave Request captions mark different letters (F, L, A), so these three do not
            ' share a key.
            _FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            _FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption and bold 8-point text. The three-argument
            ' Color.FromArgb takes red, green and blue at full opacity, so the colour is red 255
            ' (Byte.MaxValue), green 247, blue 91.
            _Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(CInt(Byte.MaxValue), 247, 91)}

            ' The panel labels get the Universal design permission, as does every filter control
            ' and filter label below. The tab, the add button and the captioned grid columns are
            ' instead placed in the "Team Leave" security group.
            _FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Universal
            _FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Universal
            _Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Universal

            ' The tab's Name "Grid" is the same string the TabStrip receives at the end of the
            ' constructor and the name given to the Grid itself. Its security group "Team Leave"
            ' matches the add button and every captioned grid column.
            _GridTab = New Tab With {.Name = "Grid", .Caption = "Team Leave"}
            _GridTab.ControlPermissions.SecurityGroup = "Team Leave"

            'Specific ScreenLayout Control Properties

            _AddTeamLeaveButton = New Button With {.Caption = "&Add Leave Request", .Name = "AddTeamLeave", .Height = 29, .IsDataAction = True}
            _AddTeamLeaveButton.ControlPermissions.SecurityGroup = "Team Leave"

            ' Each filter input follows one pattern: a Name equal to its property name, IsFilter
            ' set, height 23, Universal design permission, and a companion label with
            ' IsFilterLabel set and a white caption. A new filter needs every one of these steps,
            ' including the permission line for both the control and its label.
            _LeaveYearFilterComboBox = New ComboBox With {.Name = "LeaveYearFilterComboBox", .IsFilter = True, .Height = 23}
            _LeaveYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal
            _LeaveYearFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Year:"}
            _LeaveYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal

            _LocationIDFilterComboBox = New ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            _LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal
            _LocationIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Work Location:"}
            _LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal

            _TeamMemberUIDFilterComboBox = New ComboBox With {.Name = "TeamMemberUIDFilterComboBox", .IsFilter = True, .Height = 23}
            _TeamMemberUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal
            _TeamMemberUIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Team Member:"}
            _TeamMemberUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal

            _LeaveApproverUIDFilterComboBox = New ComboBox With {.Name = "LeaveApproverUIDFilterComboBox", .IsFilter = True, .Height = 23}
            _LeaveApproverUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal
            _LeaveApproverUIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Leave Approver:"}
            _LeaveApproverUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal

            _LeaveTypeIDFilterComboBox = New ComboBox With {.Name = "LeaveTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            _LeaveTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal
            _LeaveTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Leave Type:"}
            _LeaveTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal

            _JobTitleIDFilterComboBox = New ComboBox With {.Name = "JobTitleIDFilterComboBox", .IsFilter = True, .Height = 23}
            _JobTitleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Universal
            _JobTitleIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Job Title:"}
            _JobTitleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal

            ' CDate parses with the current culture, but both day and month are 01 in these
            ' bounds. A day-first or month-first reading gives 1 January either way, so the range
            ' is the same under any culture. The format shows a two-digit day, the abbreviated
            ' month name and a four-digit year.
            _FilterFromDateFilterDatePicker = New DatePicker With {.Name = "FilterFromDateFilterDatePicker", .FormatString = "dd MMM yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            _FilterFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Universal
            _FilterFromDateFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "From Date:"}
            _FilterFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal

            ' Mirrors the From picker exactly, so both ends of the range accept the same dates and
            ' display alike.
            _FilterToDateFilterDatePicker = New DatePicker With {.Name = "FilterToDateFilterDatePicker", .FormatString = "dd MMM yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            _FilterToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Universal
            _FilterToDateFilterDatePicker_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "To Date:"}
            _FilterToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal

            ' The control name speaks of not-approved records while the caption asks "Requires
            ' Approval?". The name shares its stem with the IsNotApproved grid column, which is
            ' also the column linked to the Approve menu item.
            _IsNotApprovedFilterCheckBox = New CheckBox With {.Name = "IsNotApprovedFilterCheckBox", .IsFilter = True, .Height = 23}
            _IsNotApprovedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Universal
            _IsNotApprovedFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Requires Approval?:"}
            _IsNotApprovedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Universal

            'Grid Column Definitions
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only column in the first group that is pinned left, and the only one
            ' with a value (21) in the fourth argument. The displayed columns put numbers such as
            ' 60 or 120 in that slot.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' These key and flag columns take their names from the DAL's TeamLeave_List field
            ' constants, so renaming a data field there renames the column with no edit here. Like
            ' the COLUMN_ group, they have no caption or security group.
            Grid_Columns.AlternativeLeaveApproverUID = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[AlternativeLeaveApproverUID], ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterFromDate = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[FilterFromDate], ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterToDate = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[FilterToDate], ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsApproved and IsNotApproved must be assigned before the dropdown menu items are
            ' built, because those items receive the current values of these shared properties.
            ' Moving these lines below the items would pass Nothing to them.
            Grid_Columns.IsApproved = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[IsApproved], ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsNotApproved = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[IsNotApproved], ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.JobTitleID = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[JobTitleID], ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LeaveApproverUID = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[LeaveApproverUID], ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LeaveTypeID = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[LeaveTypeID], ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[LocationID], ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The same TeamLeaveID field name is passed to the Grid as its third argument.
            Grid_Columns.TeamLeaveID = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[TeamLeaveID], ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TeamMemberUID = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[TeamMemberUID], ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[TrafficLightID], ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' LeaveYear's custom pattern "################0" has no grouping comma, so a
            ' four-digit year prints without a thousands separator. "d0" is the standard decimal
            ' format with no zero padding.
            Grid_Columns.LeaveYear = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[LeaveYear], ColumnType.Numeric, "Leave Year", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ' The text columns leave the fourth slot as Nothing and put a number (25, 152, 35, 50)
            ' in the eleventh argument instead. All three user display-name columns use the same
            ' 152.
            Grid_Columns.LocationName = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[LocationName], ColumnType.TextBox, "Work Location", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 25, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TeamMemberUserDisplayName = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[TeamMemberUserDisplayName], ColumnType.TextBox, "Team Member", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 152, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.JobTitleName = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[JobTitleName], ColumnType.TextBox, "Job Title", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 35, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LeaveApproverUserDisplayName = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[LeaveApproverUserDisplayName], ColumnType.TextBox, "Leave Approver", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 152, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LeaveTypeName = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[LeaveTypeName], ColumnType.TextBox, "Leave Type", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 25, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HolidayName = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[HolidayName], ColumnType.TextBox, "Public Holiday", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 50, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Centred checkbox with 60 in the width slot. It is the only checkbox column with a
            ' caption; IsApproved and IsNotApproved above have none.
            Grid_Columns.IsBlackout = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[IsBlackout], ColumnType.CheckBox, "Blackout?", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "ddd dd MMM yyyy" puts the abbreviated weekday name before the day, month and year.
            ' These two columns get 120 in the width slot, against 90 for RequestDate, whose
            ' format drops the weekday.
            Grid_Columns.FromDate = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[FromDate], ColumnType.TextBox, "From Date", 120, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)
            Grid_Columns.ToDate = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[ToDate], ColumnType.TextBox, "To Date", 120, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)
            ' vbNewLine splits the caption over two header lines. In the custom pattern, commas
            ' between digit placeholders turn on grouping, and ".#" allows at most one decimal, so
            ' 7.5 prints as 7.5 and 8 prints as 8 with no trailing point.
            Grid_Columns.NoOfHours = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[NoOfHours], ColumnType.Numeric, "No of Hrs" & vbNewLine & "Per Day", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.#", "g1", Nothing)
            ' "n0" is the standard number format with group separators and no decimals, so 1234
            ' shows as 1,234 under an English culture.
            Grid_Columns.WorkingDayCount = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[WorkingDayCount], ColumnType.Numeric, "Working" & vbNewLine & "Days", 60, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' A Separator column with a literal name and 5 in the width slot, assigned between the
            ' day counts and the request and approval columns.
            Grid_Columns.PreSeparator112341 = New GridColumn("PreSeparator112341", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.RequestDate = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[RequestDate], ColumnType.TextBox, "Requested Date", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' "HH:mm" adds hours and minutes in 24-hour form, so this is the only date column that
            ' shows a time of day.
            Grid_Columns.ApprovedDateTime = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[ApprovedDateTime], ColumnType.TextBox, "Approved" & vbNewLine & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, Nothing, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            Grid_Columns.ApprovedByUserDisplayName = New GridColumn(TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[ApprovedByUserDisplayName], ColumnType.TextBox, "Approved By", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, False, False, 152, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Pinned right with Universal permission. It is the only column whose seventh argument
            ' is True.
            Grid_Columns.EditTeamLeaveButton = New GridColumn("GRID_EDITTEAMLEAVEBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Universal, True, False, False, False, Nothing, Nothing, Nothing, "Team Leave", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Approve is linked to the IsNotApproved column and Un-Approve to IsApproved through
            ' the last argument, and both sit in the "Leave Approval" group. The fourth argument
            ' repeats "GridDropdownButton", the name given to the dropdown column below.
            Dim TeamLeaveApprovalButton = New DropDownButtonMenuItem("GRID_EDITTEAMLEAVE_APPROVALBUTTON", "Approve", Nothing, "GridDropdownButton", "Leave Approval", False, True, DropDownButtonMenuItemType.Button, Nothing, Grid_Columns.IsNotApproved)
            Dim TeamLeaveUnApproveButton = New DropDownButtonMenuItem("GRID_TEAMLEAVE_UNAPPROVEBUTTON", "Un-Approve", Nothing, "GridDropdownButton", "Leave Approval", False, True, DropDownButtonMenuItemType.Button, Nothing, Grid_Columns.IsApproved)

            ' Differs from the two approval items in its "User Admin" group, a False seventh
            ' argument and no linked column.
            Dim EditDBUserButton = New DropDownButtonMenuItem("GRID_EDITDBUSERBUTTON", "User Details >>", Nothing, "GridDropdownButton", "User Admin", False, False, DropDownButtonMenuItemType.Button, Nothing, Nothing)

            ' The items are passed in the order Approve, Un-Approve, User Details. This column
            ' uses the "Universal Full Access" group rather than "Team Leave" and, like the edit
            ' button, is pinned right.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDown, "Related Actions >>", 118, PinnedColumnPosition.Right, PermissionType.Universal, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {TeamLeaveApprovalButton, TeamLeaveUnApproveButton, EditDBUserButton}, Nothing, Nothing, Nothing)

            ' By this point every shared Grid_Columns property has been assigned, so anything that
            ' reads the columns through the type passed here finds them set. The Grid is named
            ' "Grid", keyed on the TeamLeaveID field and placed in the "Team Leave" group.
            _Grid = New Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.TeamLeave_List.Fields.[TeamLeaveID],
                               PermissionType.Universal, False, False, True, False, False, False,
                               "Team Leave", False, Nothing, Nothing, Nothing, False, False)

            ' Reads the GridTab property, so it must come after the assignment to _GridTab. The
            ' selected name "Grid" matches that tab's Name.
            _Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            ' The last step of the constructor and the only use of _cfg.
            _Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        'Grid Column Definitions
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Every member is Shared, so the structure holds no per-instance data. All Fields
            ''' instances read the same column objects, and each construction replaces them. The
            ''' Grid receives this type through GetType, not an instance of it.
            ''' </summary>
            Public Shared Property [COLUMN_ISVALID] As GridColumn
            Public Shared Property [COLUMN_HASCHANGED] As GridColumn
            Public Shared Property [COLUMN_ISDELETED] As GridColumn
            Public Shared Property [COLUMN_ERRORFLAG] As GridColumn
            Public Shared Property [COLUMN_ERRORBUTTON] As GridColumn
            Public Shared Property [COLUMN_ERRORTEXT] As GridColumn

            ''' <summary>
            ''' Data-field columns without captions, each named from the DAL field constants and
            ''' given View permission.
            ''' </summary>
            Public Shared Property [AlternativeLeaveApproverUID] As GridColumn
            Public Shared Property [FilterFromDate] As GridColumn
            Public Shared Property [FilterToDate] As GridColumn
            Public Shared Property [IsApproved] As GridColumn
            Public Shared Property [IsNotApproved] As GridColumn
            Public Shared Property [JobTitleID] As GridColumn
            Public Shared Property [LeaveApproverUID] As GridColumn
            Public Shared Property [LeaveTypeID] As GridColumn
            Public Shared Property [LocationID] As GridColumn
            Public Shared Property [TeamLeaveID] As GridColumn
            Public Shared Property [TeamMemberUID] As GridColumn
            Public Shared Property [TrafficLightID] As GridColumn

            ''' <summary>
            ''' Captioned, Edit-permission columns, listed in the same order the constructor assigns
            ''' them.
            ''' </summary>
            Public Shared Property [LeaveYear] As GridColumn
            Public Shared Property [LocationName] As GridColumn
            Public Shared Property [TeamMemberUserDisplayName] As GridColumn
            Public Shared Property [JobTitleName] As GridColumn
            Public Shared Property [LeaveApproverUserDisplayName] As GridColumn
            Public Shared Property [LeaveTypeName] As GridColumn
            Public Shared Property [HolidayName] As GridColumn
            Public Shared Property [IsBlackout] As GridColumn
            Public Shared Property [FromDate] As GridColumn
            Public Shared Property [ToDate] As GridColumn
            Public Shared Property [NoOfHours] As GridColumn
            Public Shared Property [WorkingDayCount] As GridColumn
            Public Shared Property [PreSeparator112341] As GridColumn
            Public Shared Property [RequestDate] As GridColumn
            Public Shared Property [ApprovedDateTime] As GridColumn
            Public Shared Property [ApprovedByUserDisplayName] As GridColumn

            ''' <summary>
            ''' The button column and the dropdown column, both pinned right in the constructor.
            ''' </summary>
            Public Shared Property [EditTeamLeaveButton] As GridColumn
            Public Shared Property [GridDropdownButton] As GridColumn
        End Structure

#Region "Properties"
        ''' <summary>
        ''' Auto-implemented properties whose hidden underscore backing fields are what the
        ''' constructor assigns. These three are the only members that implement IFields.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' All filter-panel controls are created in the constructor. A replacement assigned later
        ''' through these setters does not get the captions or permission settings made there.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' The only property with an initializer, so it already holds its value when the
        ''' constructor body starts. Because it is Integer?, callers can also set it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4701
        ''' <summary>
        ''' Holds a strip wrapping GridTab alone, built as the last control in the constructor.
        ''' </summary>
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab

        ''' <summary>
        ''' Each filter property pairs with a _Label property holding its caption, and the
        ''' constructor sets up both members of each pair together.
        ''' </summary>
        Public Property AddTeamLeaveButton As Button
        Public Property LeaveYearFilterComboBox As ComboBox
        Public Property LeaveYearFilterComboBox_Label As Label
        Public Property LocationIDFilterComboBox As ComboBox
        Public Property LocationIDFilterComboBox_Label As Label
        Public Property TeamMemberUIDFilterComboBox As ComboBox
        Public Property TeamMemberUIDFilterComboBox_Label As Label
        Public Property LeaveApproverUIDFilterComboBox As ComboBox
        Public Property LeaveApproverUIDFilterComboBox_Label As Label
        Public Property LeaveTypeIDFilterComboBox As ComboBox
        Public Property LeaveTypeIDFilterComboBox_Label As Label
        Public Property JobTitleIDFilterComboBox As ComboBox
        Public Property JobTitleIDFilterComboBox_Label As Label
        Public Property FilterFromDateFilterDatePicker As DatePicker
        Public Property FilterFromDateFilterDatePicker_Label As Label
        Public Property FilterToDateFilterDatePicker As DatePicker
        Public Property FilterToDateFilterDatePicker_Label As Label
        Public Property IsNotApprovedFilterCheckBox As CheckBox
        Public Property IsNotApprovedFilterCheckBox_Label As Label

        ''' <summary>
        ''' Built after every column is assigned. Its columns come from the shared Grid_Columns
        ''' properties, not from this instance.
        ''' </summary>
        Public Property Grid As Grid
#End Region

    End Class

End Namespace
