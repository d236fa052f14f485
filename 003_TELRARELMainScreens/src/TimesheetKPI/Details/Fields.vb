Imports System.Drawing
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos

Namespace TimesheetKPI.Details

    ''' <summary>
    ''' This class holds every control, grid and column definition for the timesheet compliance
    ''' screen. All of them are created once in the constructor.
    ''' </summary>
    Public Class Fields : Implements IFields

        ''' <summary>
        ''' This is only read when the tab strip's custom key handlers are set up in the
        ''' constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' The three header labels are the only members whose properties carry an Implements clause
        ''' for IFields. Each is created once in the constructor with a StyleHelper font and a fixed
        ''' colour. Only the title and the user-info label get a caption there.
        ''' </summary>
        Private _HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Nothing in this class ever writes a caption to the subtitle label after it is created.
        ''' Any text it carries has to be set on this object by code that holds the Fields instance.
        ''' </summary>
        Private _HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The caption joins the display name and the role with a spaced hyphen. A user shown as A
        ''' with role B therefore reads "A - B". AutoSize is off and no width is set here, so the
        ''' text sits top right within whatever width the label is later given.
        ''' </summary>
        Private _HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Clear and Filter are the two action buttons of the filter panel. Both are created with
        ''' an access-key caption and height 29, but with no Name and no permission setting. The
        ''' export buttons, by contrast, receive both a Name and a security group.
        ''' </summary>
        Private _FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' No event handler is attached to this button anywhere in this class. Pressing it only
        ''' does something if code holding the Fields instance subscribes to it.
        ''' </summary>
        Private _FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' The expanded and collapsed filter labels share the caption "Filters", the 14-point font
        ''' and white text. The collapsed one alone is vertical. The constructor sets both to design
        ''' permission Unsecure.
        ''' </summary>
        Private _FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Private _FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The collapse and expand buttons differ only in caption, "&lt;&lt;" against "&gt;&gt;".
        ''' Neither gets a Name, a security group or a design permission in the constructor.
        ''' </summary>
        Private _FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
        Private _FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' The label starts with an empty caption and is marked Unsecure. This class never writes
        ''' to it again, so any validation text must come from whoever holds the Fields instance.
        ''' </summary>
        Private _Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' This is the backing field for AppScreenID. It holds Nothing only until the first
        ''' statement of the constructor assigns the fixed number through the property.
        ''' </summary>
        Private _AppScreenID As Integer?
        ''' <summary>
        ''' This field holds the strip built in the final steps of the constructor. It is Nothing
        ''' while every earlier control and grid is being created, so nothing built before it can
        ''' use the strip during construction.
        ''' </summary>
        Private _Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        ''' <summary>
        ''' There are two tab objects, one for the summary view and one for the breakdown view. Both
        ''' share one security group and are handed to the strip in this order, summary first.
        ''' </summary>
        Private _TimesheetKPI_SummaryTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Private _TimesheetKPITab As RalnoRo.WinForms.Layout.Tabs.Tab
        ''' <summary>
        ''' The summary export button takes E as its access key and is named
        ''' "ExportTimesheetKPI_Summary". The breakdown button takes X and is named
        ''' "ExportTimesheetKPI". Each Name is its property name with the trailing word Button
        ''' removed.
        ''' </summary>
        Private _ExportTimesheetKPI_SummaryButton As RalnoRo.WinForms.Controls.Buttons.Button
        Private _ExportTimesheetKPIButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Both date pickers share the format "dd MMM yyyy", the same bounds and IsRequired. Each
        ''' CDate string has 1 as both day and month, so a bound parses to 1 January whichever
        ''' day-month order the current culture uses.
        ''' </summary>
        Private _DateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Private _DateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Nothing in this class compares the From and To pickers. A To date earlier than the From
        ''' date is therefore not rejected by anything here.
        ''' </summary>
        Private _DateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
        Private _DateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The four combo boxes follow one pattern: a Name equal to the property name, IsFilter on,
        ''' height 23, and no items or data source. Each shares its base name with a hidden Long ID
        ''' column kept in both grids.
        ''' </summary>
        Private _LocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Private _LocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The team member combo box shares its base name with TeamMemberUID. That same list field
        ''' is the third argument given to both grid constructors.
        ''' </summary>
        Private _TeamMemberUIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Private _TeamMemberUIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The job title group combo box pairs by base name with the hidden JobTitleGroupID column,
        ''' which both grids define with type Long and Hidden permission.
        ''' </summary>
        Private _JobTitleGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Private _JobTitleGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The parent user group combo box pairs by base name with the hidden ParentUserGroupID
        ''' column. Its caption reads "Group:", which is also the heading of the visible
        ''' UserGroupName column.
        ''' </summary>
        Private _ParentUserGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Private _ParentUserGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' This is the only checkbox filter. Its Name, like its property name, carries the
        ''' TimesheetKPI_ prefix that none of the other filter controls use.
        ''' </summary>
        Private _TimesheetKPI_IsMissingHoursFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Private _TimesheetKPI_IsMissingHoursFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' The summary grid is built after all 22 shared columns of
        ''' TimesheetKPI_SummaryGrid_Columns are assigned. Its name string equals the property name.
        ''' </summary>
        Private _TimesheetKPI_SummaryGrid As RalnoRo.WinForms.Controls.Grids.Grid
        ''' <summary>
        ''' The breakdown grid is built from the 23 shared columns of TimesheetKPIGrid_Columns. Both
        ''' grid constructor calls use the same argument pattern apart from the grid name, the
        ''' structure type and the list field passed third.
        ''' </summary>
        Private _TimesheetKPIGrid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' The constructor builds the header, filter, tab and export controls first, then each
        ''' grid's columns followed by that grid, and the tab strip last. The tab strip is built
        ''' last because it needs both tabs and the stored configuration.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            ' This is assigned before anything else. The property is Nullable to match the
            ' interface, but this constructor always gives it a value.
            AppScreenID = 4791
            ' The configuration is stored before any control is built, because the tab strip's key
            ' handlers read it at the end of the constructor.
            _cfg = configuration

            'Initialise Header Panel Controls
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Timesheet Compliance"}
            ' The subtitle is created with no caption, in yellow 12-point text.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is built once here from the current user. It does not change if that
            ' user's name or role changes while the screen is open.
            HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            'Initialise Form Level Controls
            FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' This label has the same caption and font as the expanded label, with vertical text
            ' orientation.
            FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Windows.Forms.Orientation.Vertical}
            ' All panel buttons here share a height of 29, while filter inputs use 23.
            FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
            ' This button is paired with the collapse button above. Their captions point in
            ' opposite directions, and nothing else in their settings tells them apart.
            FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
            ' The ampersand marks the access key: F for Filter and L for Clear. The export buttons
            ' take E and X, so the four letters stay distinct.
            FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
            ' Like the Filter button, this one gets no Name. Among the buttons created in this
            ' constructor, only the two export buttons receive a Name.
            FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
            ' The caption starts empty. The text is bold 8-point in a custom yellow, so it stands
            ' out from the white filter labels.
            Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Filter-panel labels use design permission Unsecure, while the tabs and export
            ' buttons are controlled by security group instead.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure
            ' The header labels and the four filter-panel buttons get no permission setting in
            ' this constructor. Of the panel's own controls, only these three labels are marked
            ' Unsecure.
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure
            ' The validation label is the third label here marked Unsecure. It thus falls under
            ' the same design permission as every filter input and filter label created below.
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure

            ' The Name set here, "TimesheetKPI_Summary", is the same string passed as the second
            ' argument when the TabStrip is built at the end of the constructor. The caption is
            ' display text and is not referenced anywhere else in this class.
            TimesheetKPI_SummaryTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "TimesheetKPI_Summary", .Caption = "Timesheet Compliance"}
            ' The tabs, export buttons, grids and visible columns all use the same "Timesheet
            ' Compliance" string. A change must reach every place, or those parts fall into
            ' different groups.
            TimesheetKPI_SummaryTab.ControlPermissions.SecurityGroup = "Timesheet Compliance"
            ' The breakdown tab's Name, "TimesheetKPI", is not passed anywhere else in this class.
            ' It reaches the strip only as the second item of the tab list.
            TimesheetKPITab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "TimesheetKPI", .Caption = "Timesheet Compliance Breakdown"}
            ' Both tabs are put into the same security group straight after creation. A rule
            ' attached to that group therefore applies to both views alike.
            TimesheetKPITab.ControlPermissions.SecurityGroup = "Timesheet Compliance"

            ' Both export buttons have IsDataAction False and are controlled by security group,
            ' not by design permission.
            ExportTimesheetKPI_SummaryButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Export Timesheet Compliance to Excel", .Name = "ExportTimesheetKPI_Summary", .Height = 29, .IsDataAction = False}
            ' The group is set after the With block because it belongs to the nested
            ' ControlPermissions object, not to a property of the button itself.
            ExportTimesheetKPI_SummaryButton.ControlPermissions.SecurityGroup = "Timesheet Compliance"
            ' X is the access key here because E is already taken by the summary export button.
            ' The letters F, L, E and X stay distinct across the four action buttons.
            ExportTimesheetKPIButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "E&xport Timesheet Compliance Breakdown to Excel", .Name = "ExportTimesheetKPI", .Height = 29, .IsDataAction = False}
            ' Both export buttons join the same group as the tabs and grids, so the exports are
            ' governed together with the views they come from.
            ExportTimesheetKPIButton.ControlPermissions.SecurityGroup = "Timesheet Compliance"


            'Filter Date From
            DateFromFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "DateFromFilterDatePicker", .FormatString = "dd MMM yyyy", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            ' Only the picker's design permission is set after creation. The required flag, the
            ' bounds and the display pattern are all given in the With block above.
            DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure
            ' The asterisk in the caption goes with IsRequired on the picker, so keep the two in
            ' step.
            DateFromFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Date From: *"}
            ' Filter labels set IsFilterLabel and white text. In this class the label is linked to
            ' its picker only through the caption; nothing else connects them.
            DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure

            'Filter Date To
            DateToFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "DateToFilterDatePicker", .FormatString = "dd MMM yyyy", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            ' The To picker repeats the From picker's format, bounds, IsRequired and height
            ' exactly. A change to one picker's range leaves the two out of step unless the other
            ' is changed too.
            DateToFilterDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure
            ' Its caption ends with an asterisk, like the From label, matching IsRequired on the
            ' To picker.
            DateToFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Date To: *"}
            DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure

            'Filter LocationID
            LocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' Unlike the date pickers, the combo boxes are not marked required and get no format
            ' or bounds. Only Name, IsFilter and height are set, plus the Unsecure permission
            ' here.
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure
            ' The caption uses the same words as the LocationName column heading in both grids.
            ' The grids split that heading over two lines, "Current Work" above "Location".
            LocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Current Work Location:"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure

            'Filter TeamMemberUID
            TeamMemberUIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TeamMemberUIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' The team member combo box and its label follow the same Unsecure pattern as every
            ' other filter pair.
            TeamMemberUIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure
            ' The caption matches the "Team Member" heading of the TeamMemberUserDisplayName
            ' column in both grids.
            TeamMemberUIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Team Member:"}
            TeamMemberUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure

            'Filter JobTitleGroupID
            JobTitleGroupIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "JobTitleGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' The job title group combo box is set to Unsecure like the other filter inputs.
            JobTitleGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure
            ' The caption matches the two-line "Job Title" and "Peer Group" heading of the
            ' JobTitleGroupName column.
            JobTitleGroupIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Job Title Peer Group:"}
            JobTitleGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure

            'Filter ParentUserGroupID
            ParentUserGroupIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ParentUserGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
            ' This combo box pairs by base name with the hidden ParentUserGroupID column. Its
            ' caption matches the visible UserGroupName heading, not a column of the same base
            ' name.
            ParentUserGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure
            ParentUserGroupIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Group:"}
            ParentUserGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure

            'Filter IsMissingHours
            TimesheetKPI_IsMissingHoursFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "TimesheetKPI_IsMissingHoursFilterCheckBox", .IsFilter = True, .Height = 23}
            ' The checkbox's base name, IsMissingHours, matches the Boolean column of the
            ' breakdown grid. The summary grid has no column of that name.
            TimesheetKPI_IsMissingHoursFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure
            ' This label sets neither ForeColor nor an asterisk. Every other filter label in this
            ' constructor is given white text.
            TimesheetKPI_IsMissingHoursFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .Caption = "Non-Compliant Timesheets Only?:"}
            TimesheetKPI_IsMissingHoursFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Unsecure

            'Initialise Tab Controls
            'Tab TimesheetKPI_SummaryTab
            TimesheetKPI_SummaryGrid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The six COLUMN_ columns share type ReadOnly, Hidden permission and no heading. Their
            ' names equal their property names, unlike data columns, which take names from the
            ' list's Fields constants.
            TimesheetKPI_SummaryGrid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetKPI_SummaryGrid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Of the six COLUMN_ columns, the error button column alone has a value in the fourth
            ' argument, 21, and alone is pinned Left. It stays Hidden like the rest.
            TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetKPI_SummaryGrid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The hidden Long ID columns take their names from the summary list's Fields
            ' constants. A renamed field in that list therefore carries through here without
            ' editing this line.
            TimesheetKPI_SummaryGrid_Columns.JobTitleGroupID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.JOBTITLEGROUPID, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetKPI_SummaryGrid_Columns.LocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.LOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetKPI_SummaryGrid_Columns.ParentUserGroupID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.PARENTUSERGROUPID, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TEAMMEMBERUID is used twice: as the name of this hidden column and as the third
            ' argument when the summary grid is built.
            TimesheetKPI_SummaryGrid_Columns.TeamMemberUID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.TEAMMEMBERUID, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The identity columns here mirror those in the breakdown grid with the same captions
            ' and settings. Keep the two sets alike so both tabs and both exports show the same
            ' headings.
            TimesheetKPI_SummaryGrid_Columns.TeamMemberUserDisplayName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.TEAMMEMBERUSERDISPLAYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, "Team Member", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible identity columns share the ReadOnly type and permission and the
            ' "Timesheet Compliance" group. They differ only in field, heading and the eleventh
            ' argument, which is 152, 35, 35, 15 and 25 in turn.
            TimesheetKPI_SummaryGrid_Columns.JobTitleName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.JOBTITLENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, "Job Title", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 35, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the heading into two lines, "Job Title" above "Peer Group". The
            ' location heading and every measure heading use the same split.
            TimesheetKPI_SummaryGrid_Columns.JobTitleGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.JOBTITLEGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, "Job Title" & vbCrLf & "Peer Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 35, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The Group column has the shortest single-line heading and the smallest eleventh
            ' argument, 15.
            TimesheetKPI_SummaryGrid_Columns.UserGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.USERGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, "Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the last of the visible identity columns. The separator after it is a
            ' Separator-type column placed between them and the measure columns.
            TimesheetKPI_SummaryGrid_Columns.LocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.LOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, "Current Work" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The separator's name string equals its property name, as with the bookkeeping
            ' columns. Data columns take their names from the list's Fields constants instead.
            TimesheetKPI_SummaryGrid_Columns.PostSeparator115444 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator115444", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' These are whole-day counts, summed in the footer and shown with "n0". For example, 3
            ' and 4 days give a footer of 7.
            TimesheetKPI_SummaryGrid_Columns.NonCompliantTimesheetDays = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.NONCOMPLIANTTIMESHEETDAYS, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, "Non-Compliant" & vbCrLf & "Timesheet Days", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Summed with "n0" like the non-compliant count.
            TimesheetKPI_SummaryGrid_Columns.CompliantTimesheetDays = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.COMPLIANTTIMESHEETDAYS, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, "Compliant" & vbCrLf & "Timesheet Days", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Summed with "n0". The footer total is the sum of the values in this column only.
            TimesheetKPI_SummaryGrid_Columns.TotalTimesheetDays = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.TOTALTIMESHEETDAYS, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, "Total" & vbCrLf & "Timesheet Days", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The value must be a fraction, because the "p1" format multiplies by 100, so 0.875
            ' shows as 87.5 %. No footer summary is set. Adding percentages across people gives
            ' nonsense: 50 % and 100 % would total 150 %.
            TimesheetKPI_SummaryGrid_Columns.CompliantTimesheetPercent = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.COMPLIANTTIMESHEETPERCENT, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, "Compliant" & vbCrLf & "Timesheet (%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
            ' The same "p1" rule applies as for the person's own percentage. The value is a
            ' fraction, so 0.6 shows as 60.0 %. It has no footer total, for the same reason.
            TimesheetKPI_SummaryGrid_Columns.PeerGroupCompliantTimesheetPercent = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_SummaryList.Fields.PEERGROUPCOMPLIANTTIMESHEETPERCENT, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, "Peer Group Compliant" & vbCrLf & "Timesheet (%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
            ' Button column names are the grid name followed by the property name, in capitals.
            ' This column is pinned right and uses design permission Unsecure, with access
            ' governed by its group.
            TimesheetKPI_SummaryGrid_Columns.EditTimesheetKPIButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("TIMESHEETKPI_SUMMARYGRID_EDITTIMESHEETKPIBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Timesheet Compliance Breakdown >>", 233, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Unsecure, True, False, False, False, Nothing, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The grid is given only the type of the column structure, not the column values.
            ' Every summary column above must therefore be assigned before this call. The third
            ' argument is the list's TEAMMEMBERUID field.
            TimesheetKPI_SummaryGrid = New RalnoRo.WinForms.Controls.Grids.Grid("TimesheetKPI_SummaryGrid", GetType(TimesheetKPI_SummaryGrid_Columns), TimesheetKPI_SummaryList.Fields.TEAMMEMBERUID, RalnoRo.WinForms.Security.PermissionType.Unsecure, False, False, False, False, False, False, "Timesheet Compliance", False, Nothing, Nothing, Nothing, False, False)
            'Tab TimesheetKPITab
            TimesheetKPIGrid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The breakdown grid repeats the six hidden COLUMN_ columns with settings identical to
            ' the summary grid's, including the error button at 21 pinned Left.
            TimesheetKPIGrid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetKPIGrid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetKPIGrid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetKPIGrid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetKPIGrid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From here the hidden IDs come from TimesheetKPI_List.Fields rather than the summary
            ' list, so each grid reads field names from its own list.
            TimesheetKPIGrid_Columns.JobTitleGroupID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.JOBTITLEGROUPID, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetKPIGrid_Columns.LocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.LOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetKPIGrid_Columns.ParentUserGroupID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.PARENTUSERGROUPID, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This TEAMMEMBERUID is also the third argument given when the breakdown grid is
            ' built.
            TimesheetKPIGrid_Columns.TeamMemberUID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.TEAMMEMBERUID, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This year field is hidden and exists only in the breakdown grid, not in the summary
            ' grid.
            TimesheetKPIGrid_Columns.TimesheetYear = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.TIMESHEETYEAR, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This mirrors the summary grid's identity columns; change both sets together.
            TimesheetKPIGrid_Columns.TeamMemberUserDisplayName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.TEAMMEMBERUSERDISPLAYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, "Team Member", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The job title heading, permission, group and eleventh argument match the summary
            ' grid's JobTitleName column exactly.
            TimesheetKPIGrid_Columns.JobTitleName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.JOBTITLENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, "Job Title", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 35, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two-line peer group heading and the value 35 are the same as in the summary
            ' grid.
            TimesheetKPIGrid_Columns.JobTitleGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.JOBTITLEGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, "Job Title" & vbCrLf & "Peer Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 35, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The group name column repeats the summary grid's heading "Group" and the value 15.
            TimesheetKPIGrid_Columns.UserGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.USERGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, "Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The location column repeats the summary grid's two-line heading and the value 25.
            TimesheetKPIGrid_Columns.LocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.LOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, "Current Work" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This separator's numeric suffix differs from the summary grid's, so the two
            ' separator names are distinct. The number is not used anywhere else in this class.
            TimesheetKPIGrid_Columns.PostSeparator115466 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator115466", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column uses the same "dd MMM yyyy" pattern as the filter pickers, so dates read
            ' alike in the filters and the grid.
            TimesheetKPIGrid_Columns.TimeSheetDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.TIMESHEETDATE, RalnoRo.WinForms.Controls.Grids.ColumnType.ReadOnly, "Timesheet" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' The custom format groups digits and keeps two decimals, so 1234.5 shows as 1,234.50
            ' with the current culture's separators. The later "n2" also gives two grouped
            ' decimals. The footer sums the column.
            TimesheetKPIGrid_Columns.WorkingHours = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.WORKINGHOURS, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, "Working" & vbCrLf & "Hours", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' This column has the same type, width, footer Sum and formats as the working hours
            ' column; only the field and the heading differ.
            TimesheetKPIGrid_Columns.TimeSheetHours = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.TIMESHEETHOURS, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, "Complaint" & vbCrLf & "Timesheet Hours", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' This column is summed in the footer with the same two-decimal formats as the other
            ' hour columns.
            TimesheetKPIGrid_Columns.MissingHours = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.MISSINGHOURS, RalnoRo.WinForms.Controls.Grids.ColumnType.Long, "Non-Compliant" & vbCrLf & "Missing Hours", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' This Boolean column matches the "Non-Compliant Timesheets Only?" filter checkbox by
            ' caption. It has no footer summary.
            TimesheetKPIGrid_Columns.IsMissingHours = New RalnoRo.WinForms.Controls.Grids.GridColumn(TimesheetKPI_List.Fields.ISMISSINGHOURS, RalnoRo.WinForms.Controls.Grids.ColumnType.Boolean, "Non-Compliant" & vbCrLf & "Timesheet?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Timesheet Compliance", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This button's security group is "Timesheets", while the rest of this grid uses
            ' "Timesheet Compliance". Access to it therefore follows a different group from the
            ' rest of the breakdown.
            TimesheetKPIGrid_Columns.ViewTimesheetButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("TIMESHEETKPIGRID_VIEWTIMESHEETBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Timesheets >>", 101, Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.Unsecure, True, False, False, False, Nothing, Nothing, Nothing, "Timesheets", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' As with the summary grid, every breakdown column above must be assigned first,
            ' because this call receives only the structure type.
            TimesheetKPIGrid = New RalnoRo.WinForms.Controls.Grids.Grid("TimesheetKPIGrid", GetType(TimesheetKPIGrid_Columns), TimesheetKPI_List.Fields.TEAMMEMBERUID, RalnoRo.WinForms.Security.PermissionType.Unsecure, False, False, False, False, False, False, "Timesheet Compliance", False, Nothing, Nothing, Nothing, False, False)

            ' The second argument refers to the summary tab by the Name given where that tab is
            ' created, so renaming one side breaks the link. Tabs are listed in display order,
            ' summary first.
            Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({TimesheetKPI_SummaryTab, TimesheetKPITab}), "TimesheetKPI_Summary")
            ' This must come after Tabs is assigned and after the configuration is stored.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' The properties below only wrap their backing fields. The constructor assigns through
        ''' them, so a setter with side effects would run during construction.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
            Get
                Return _HeaderPanelTitleLabel
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                ' The setter stores the reference only. Nothing from the old label, such as font
                ' or caption, is copied onto the new one.
                _HeaderPanelTitleLabel = value
            End Set
        End Property
        ''' <summary>
        ''' This property implements IFields.HeaderPanelSubTitleLabel, so code holding only the
        ''' interface can reach this label and give it a caption.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
            Get
                Return _HeaderPanelSubTitleLabel
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelSubTitleLabel = value
            End Set
        End Property
        ''' <summary>
        ''' This is the third and last property tied to IFields by an Implements clause. Every
        ''' property after it is reachable only through the Fields type itself.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
            Get
                Return _HeaderPanelUserInfoLabel
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _HeaderPanelUserInfoLabel = value
            End Set
        End Property

        ''' <summary>
        ''' This property is read-write with no Implements clause. Replacing the button swaps the
        ''' reference only, and none of the caption or height settings from the constructor are
        ''' applied again.
        ''' </summary>
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _FilterPanelClearButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _FilterPanelClearButton = value
            End Set
        End Property
        ''' <summary>
        ''' The getter returns the same Filter button object created in the constructor for the life
        ''' of the instance, unless a caller replaces it through the setter.
        ''' </summary>
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _FilterPanelFilterButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _FilterPanelFilterButton = value
            End Set
        End Property
        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _FilterPanelExpandedFilterLabel
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _FilterPanelExpandedFilterLabel = value
            End Set
        End Property
        ''' <summary>
        ''' The collapsed label shares its caption and font with the expanded label. Replacing one
        ''' through its setter leaves the other unchanged.
        ''' </summary>
        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _FilterPanelCollapsedFilterLabel
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _FilterPanelCollapsedFilterLabel = value
            End Set
        End Property
        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _FilterPanelCollapseButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _FilterPanelCollapseButton = value
            End Set
        End Property
        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _FilterPanelExpandButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _FilterPanelExpandButton = value
            End Set
        End Property
        ''' <summary>
        ''' Captions written to the returned label are stored on the same object created in the
        ''' constructor, which starts empty.
        ''' </summary>
        Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _Filter_ValidationLabel
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _Filter_ValidationLabel = value
            End Set
        End Property

        ''' <summary>
        ''' This is Nullable to match IFields, but it is never left empty after construction.
        ''' </summary>
        Public Property AppScreenID As Integer?
            Get
                ' This returns the number assigned first in the constructor. It stays set after
                ' construction unless a caller assigns Nothing through the setter.
                Return _AppScreenID
            End Get
            Set(ByVal value As Integer?)
                ' No check is made here, so Nothing or any other number is accepted.
                _AppScreenID = value
            End Set
        End Property

        ''' <summary>
        ''' Tabs has no Implements clause. Assigning a new strip skips UseCustomKeyHandlers, which
        ''' the constructor calls only once, on the strip it builds.
        ''' </summary>
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
            Get
                Return _Tabs
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.TabStrip)
                _Tabs = value
            End Set
        End Property
        ''' <summary>
        ''' This tab is not part of IFields, so code holding only the interface cannot reach it
        ''' directly. It is one of the two tabs in the Tabs strip.
        ''' </summary>
        Public Property TimesheetKPI_SummaryTab As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                ' This returns the summary tab, which is also the first item in the list the strip
                ' was built from.
                Return _TimesheetKPI_SummaryTab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _TimesheetKPI_SummaryTab = value
            End Set
        End Property
        ''' <summary>
        ''' This is the breakdown tab, the second item in the strip's list. Its Name is not
        ''' referenced by any string in this class.
        ''' </summary>
        Public Property TimesheetKPITab As RalnoRo.WinForms.Layout.Tabs.Tab
            Get
                Return _TimesheetKPITab
            End Get
            Set(ByVal value As RalnoRo.WinForms.Layout.Tabs.Tab)
                _TimesheetKPITab = value
            End Set
        End Property
        ''' <summary>
        ''' Export buttons are read-write like every other property here. The security group lives
        ''' on the button object, so a replacement arrives without it unless the caller sets it.
        ''' </summary>
        Public Property ExportTimesheetKPI_SummaryButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _ExportTimesheetKPI_SummaryButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _ExportTimesheetKPI_SummaryButton = value
            End Set
        End Property
        Public Property ExportTimesheetKPIButton As RalnoRo.WinForms.Controls.Buttons.Button
            Get
                Return _ExportTimesheetKPIButton
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Buttons.Button)
                _ExportTimesheetKPIButton = value
            End Set
        End Property

        ''' <summary>
        ''' The date picker properties have no Implements clause, so code holding only IFields
        ''' cannot reach them.
        ''' </summary>
        Public Property DateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
            Get
                Return _DateFromFilterDatePicker
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker)
                _DateFromFilterDatePicker = value
            End Set
        End Property
        Public Property DateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _DateFromFilterDatePicker_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _DateFromFilterDatePicker_Label = value
            End Set
        End Property
        ''' <summary>
        ''' The To picker follows the same plain pattern as the From picker property.
        ''' </summary>
        Public Property DateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
            Get
                Return _DateToFilterDatePicker
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker)
                _DateToFilterDatePicker = value
            End Set
        End Property
        Public Property DateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _DateToFilterDatePicker_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _DateToFilterDatePicker_Label = value
            End Set
        End Property
        ''' <summary>
        ''' The combo boxes, the checkbox and their labels are not part of IFields, unlike the date
        ''' pickers and their labels. Code holding only the interface cannot reach them.
        ''' </summary>
        Public Property LocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _LocationIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _LocationIDFilterComboBox = value
            End Set
        End Property
        ''' <summary>
        ''' Each filter label property returns the label built alongside its input. Swapping the
        ''' label does not swap the input.
        ''' </summary>
        Public Property LocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _LocationIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _LocationIDFilterComboBox_Label = value
            End Set
        End Property
        Public Property TeamMemberUIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _TeamMemberUIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _TeamMemberUIDFilterComboBox = value
            End Set
        End Property
        ''' <summary>
        ''' The team member label's caption, "Team Member:", is set only in the constructor.
        ''' </summary>
        Public Property TeamMemberUIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _TeamMemberUIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _TeamMemberUIDFilterComboBox_Label = value
            End Set
        End Property
        Public Property JobTitleGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _JobTitleGroupIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _JobTitleGroupIDFilterComboBox = value
            End Set
        End Property
        ''' <summary>
        ''' The peer group label follows the same plain get and set pattern as the other filter
        ''' labels.
        ''' </summary>
        Public Property JobTitleGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _JobTitleGroupIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _JobTitleGroupIDFilterComboBox_Label = value
            End Set
        End Property
        Public Property ParentUserGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
            Get
                Return _ParentUserGroupIDFilterComboBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox)
                _ParentUserGroupIDFilterComboBox = value
            End Set
        End Property
        ''' <summary>
        ''' The "Group:" label belongs to the ParentUserGroupID combo box.
        ''' </summary>
        Public Property ParentUserGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _ParentUserGroupIDFilterComboBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _ParentUserGroupIDFilterComboBox_Label = value
            End Set
        End Property
        Public Property TimesheetKPI_IsMissingHoursFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
            Get
                Return _TimesheetKPI_IsMissingHoursFilterCheckBox
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox)
                _TimesheetKPI_IsMissingHoursFilterCheckBox = value
            End Set
        End Property
        ''' <summary>
        ''' This is the only filter label built without white text.
        ''' </summary>
        Public Property TimesheetKPI_IsMissingHoursFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
            Get
                Return _TimesheetKPI_IsMissingHoursFilterCheckBox_Label
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Labels.Label)
                _TimesheetKPI_IsMissingHoursFilterCheckBox_Label = value
            End Set
        End Property

        'Grids
        Public Property TimesheetKPI_SummaryGrid As RalnoRo.WinForms.Controls.Grids.Grid
            Get
                Return _TimesheetKPI_SummaryGrid
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Grids.Grid)
                ' The setter replaces the grid reference only. The shared column definitions in
                ' the structure below are untouched by it.
                _TimesheetKPI_SummaryGrid = value
            End Set
        End Property
        ''' <summary>
        ''' The column properties are Shared. Each new Fields instance overwrites them for every
        ''' instance in the process, so only the most recently built screen's column objects stay
        ''' here.
        ''' </summary>
        Friend Structure TimesheetKPI_SummaryGrid_Columns
            ''' <summary>
            ''' Properties are declared in the order the constructor assigns them. A property added
            ''' here but never assigned in the constructor stays Nothing when the grid is built from
            ''' this type.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The four hidden ID columns come next, each of type Long. TeamMemberUserDisplayName
            ''' then starts the visible identity columns.
            ''' </summary>
            Public Shared Property JobTitleGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ParentUserGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TeamMemberUID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TeamMemberUserDisplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property JobTitleName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property JobTitleGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property UserGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The separator is placed between the identity columns and the day-count columns.
            ''' </summary>
            Public Shared Property PostSeparator115444 As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The three day-count columns are Long and summed with "n0". For example, 1234 shows
            ''' as 1,234 under a culture that groups by thousands with a comma. The two percent
            ''' columns that follow use "p1" and no summary.
            ''' </summary>
            Public Shared Property NonCompliantTimesheetDays As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CompliantTimesheetDays As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TotalTimesheetDays As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property CompliantTimesheetPercent As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PeerGroupCompliantTimesheetPercent As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The edit button is the last column declared and the only one in this grid pinned
            ''' Right. Its fourth argument is 233.
            ''' </summary>
            Public Shared Property EditTimesheetKPIButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure

        Public Property TimesheetKPIGrid As RalnoRo.WinForms.Controls.Grids.Grid
            Get
                Return _TimesheetKPIGrid
            End Get
            Set(ByVal value As RalnoRo.WinForms.Controls.Grids.Grid)
                ' As with the summary grid, replacing this grid leaves its shared columns in
                ' place.
                _TimesheetKPIGrid = value
            End Set
        End Property
        ''' <summary>
        ''' Shared like the summary columns. Building another Fields replaces these definitions for
        ''' all instances.
        ''' </summary>
        Friend Structure TimesheetKPIGrid_Columns
            ''' <summary>
            ''' This structure holds one more property than the summary structure, TimesheetYear,
            ''' for 23 columns in all.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property JobTitleGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property ParentUserGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TeamMemberUID As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The hidden year column sits between the ID columns and the visible identity columns.
            ''' </summary>
            Public Shared Property TimesheetYear As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TeamMemberUserDisplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property JobTitleName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property JobTitleGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property UserGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PostSeparator115466 As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The date column and the Boolean column are centre-aligned, while the three hour
            ''' columns are right-aligned.
            ''' </summary>
            Public Shared Property TimeSheetDate As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The three hour columns share type Long, the value 90, footer Sum and the same custom
            ''' and "n2" formats.
            ''' </summary>
            Public Shared Property WorkingHours As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property TimeSheetHours As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property MissingHours As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsMissingHours As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The view button is the only column in either structure whose security group is
            ''' "Timesheets". It is pinned Right with 101 as its fourth argument.
            ''' </summary>
            Public Shared Property ViewTimesheetButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        End Structure

    End Class

End Namespace
