Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports Telerik.WinControls.UI

Namespace ProjectEfficiency.Details

  ''' <summary>
  ''' Builds the controls of the project efficiency screen (as the sibling list screens do): the
  ''' filter panel, one tab per view, each with its own filters, export button and grid. Grid column
  ''' names are the silos' field names; button names are the keys in Constants.
  ''' </summary>
  Partial Public Class Fields

    ''' <summary>
    ''' Builds every header label, filter control, tab, export button and grid column for the screen
    ''' in one pass, and keeps the passed configuration for the tab strip's key handling. This
    ''' constructor adds no control to a container, binds no data and attaches no event handlers. It
    ''' only creates objects and sets their captions, sizes, names and permission settings. The
    ''' statements run top to bottom, and two orders matter. Each grid's columns are assigned before
    ''' that grid is built. All four tabs exist before the tab strip that lists them is created.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

      ' Assigned first because the only read of _cfg in this constructor is the last statement,
      ' Tabs.UseCustomKeyHandlers(_cfg). If this assignment moved below that call, the strip would
      ' receive the field's earlier value instead of the argument. No check is made here, so a
      ' Nothing configuration is stored as is and handed on unchanged.
      _cfg = configuration

      ' The title is the only header label with fixed caption text. It uses the same GetFont
      ' arguments (14, False, False) as the two "Filters" captions, so changing the size here
      ' alone makes the header and filter captions differ. None of the three header labels
      ' receives any ControlPermissions setting in this constructor.
      HeaderPanelTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Project Efficiency"}
      ' Of the three header labels, only the subtitle gets no Caption here. It starts with no text
      ' from this constructor and differs from the title only in its 12-point size and yellow
      ' colour.
      HeaderPanelSubTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
      ' The caption is computed once, when the constructor runs, by joining the current user's
      ' display name, a spaced hyphen and the role. For a display name "A. User" and role "Admin"
      ' it reads "A. User - Admin". Because the string is built here, a later change to
      ' WFSV.CurrentUser does not show until the caption is set again. VB's & treats a Nothing
      ' operand as an empty string, giving " - Admin". If CurrentUser itself is Nothing, the
      ' member access throws before the label exists. With AutoSize False, the TopRight alignment
      ' works within the label's own bounds.
      HeaderPanelUserInfoLabel = New Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False,
        .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

      ' The expanded and collapsed captions are two separate labels with identical text and font.
      ' The collapsed one differs only by its vertical TextOrientation, so editing the caption or
      ' the font means editing both lines.
      FilterPanelExpandedFilterLabel = New Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
      FilterPanelCollapsedFilterLabel = New Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
      ' Collapse and expand are two separate buttons rather than one button whose caption toggles.
      ' Each is 29 high, like every button created in this constructor. None of the four
      ' filter-panel buttons receives a security group or design permission here, unlike the
      ' export buttons further down.
      FilterPanelCollapseButton = New Buttons.Button With {.Caption = "<<", .Height = 29}
      FilterPanelExpandButton = New Buttons.Button With {.Caption = ">>", .Height = 29}
      ' Under the Windows Forms ampersand convention, the ampersand marks the access-key letter: F
      ' in "&Filter" and L in "C&lear". If these captions are edited, keep the two letters
      ' distinct from each other and from other access keys on the screen, or the same Alt
      ' combination will point at more than one control.
      FilterPanelFilterButton = New Buttons.Button With {.Caption = "&Filter", .Height = 29}
      FilterPanelClearButton = New Buttons.Button With {.Caption = "C&lear", .Height = 29}
      ' The validation label starts with an empty caption. Its GetFont call passes True as the
      ' second argument, whereas every other GetFont call here passes False, so it is styled
      ' unlike the other labels. The three-argument Color.FromArgb takes red 255, green 247 and
      ' blue 91, with alpha left fully opaque.
      Filter_ValidationLabel = New Labels.Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
      ' Only these two filter captions are given AuthenticatedUser as their design permission, and
      ' neither gets a SecurityGroup. By contrast, every tab, filter input, filter label, export
      ' button and grid below names the "Project Efficiency Hours" group. That group name is
      ' repeated as a separate string literal at each occurrence, so renaming the group means
      ' changing every one of them, including the group argument inside each grid column.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AuthenticatedUser
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AuthenticatedUser

      ' Each tab's Name comes from a constant, and its security group is set on the next line
      ' because the tab object must exist before its ControlPermissions can be reached. The
      ' TAB_PROJECTEFFICIENCY_BYTEAMMEMBER constant used here is passed again as the tab strip's
      ' second argument at the end. That ties the strip to this tab by name, so changing either
      ' use alone breaks the match.
      ProjectEfficiency_ByTeamMemberTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_PROJECTEFFICIENCY_BYTEAMMEMBER, .Caption = "By Team Member"}
      ProjectEfficiency_ByTeamMemberTab.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ProjectEfficiency_ByClientTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_PROJECTEFFICIENCY_BYCLIENT, .Caption = "By Client"}
      ProjectEfficiency_ByClientTab.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ProjectEfficiency_ByProjectTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_PROJECTEFFICIENCY_BYPROJECT, .Caption = "By Project"}
      ProjectEfficiency_ByProjectTab.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ' The caption "Project Actions" does not follow the name, unlike the other three tabs whose
      ' captions echo their constants. Code that looks this tab up must use TAB_PROJECTEFFICIENCY,
      ' while users see only the caption, so a search by visible text will not find the constant.
      ProjectEfficiencyTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = TAB_PROJECTEFFICIENCY, .Caption = "Project Actions"}
      ProjectEfficiencyTab.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' Every filter input follows the same pattern. The control is created with a Name string
      ' equal to its field name and a height of 23, then given the security group, then ReadWrite
      ' as its design permission. Its caption label gets only the security group and never a
      ' design permission. The Name is a separate literal, so renaming the field does not rename
      ' the control; keep both in step.
      ProjectEfficiency_ClientIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ProjectEfficiency_ClientIDFilterComboBox", .Height = 23}
      ProjectEfficiency_ClientIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ProjectEfficiency_ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      ProjectEfficiency_ClientIDFilterComboBox_Label = New Labels.Label With {.Caption = "Client:"}
      ProjectEfficiency_ClientIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' The Client, Project and Team Role combos carry no view prefix, unlike the later combos
      ' prefixed ByTeamMember_, ByClient_ and ByProject_. This constructor places none of them on
      ' a tab, so here the prefix in the field name is the only link between a filter and a view.
      ProjectEfficiency_ProjectIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ProjectEfficiency_ProjectIDFilterComboBox", .Height = 23}
      ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      ProjectEfficiency_ProjectIDFilterComboBox_Label = New Labels.Label With {.Caption = "Project:"}
      ProjectEfficiency_ProjectIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' Among the four grid column sets, only ProjectEfficiencyGrid_Columns defines TEAMROLEID and
      ' TEAMROLENAME. That makes this the one unprefixed filter whose field matches a column in
      ' just one grid.
      ProjectEfficiency_TeamRoleIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ProjectEfficiency_TeamRoleIDFilterComboBox", .Height = 23}
      ProjectEfficiency_TeamRoleIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ProjectEfficiency_TeamRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      ProjectEfficiency_TeamRoleIDFilterComboBox_Label = New Labels.Label With {.Caption = "Team Role:"}
      ProjectEfficiency_TeamRoleIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' Four export buttons are created, one named after each grid, all with the same "Export to
      ' Excel" caption. Code telling them apart must use the Name or the field, not the caption.
      ' Their Names are upper case, unlike the mixed-case Names of the filter inputs.
      ' DefaultTabStop False is set on these four buttons and on no other control in this
      ' constructor.
      ExportProjectEfficiency_ByTeamMemberButton = New Buttons.Button With {.Name = "EXPORTPROJECTEFFICIENCY_BYTEAMMEMBERBUTTON", .Caption = "Export to Excel", .Height = 29, .DefaultTabStop = False}
      ExportProjectEfficiency_ByTeamMemberButton.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ExportProjectEfficiency_ByClientButton = New Buttons.Button With {.Name = "EXPORTPROJECTEFFICIENCY_BYCLIENTBUTTON", .Caption = "Export to Excel", .Height = 29, .DefaultTabStop = False}
      ExportProjectEfficiency_ByClientButton.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ExportProjectEfficiency_ByProjectButton = New Buttons.Button With {.Name = "EXPORTPROJECTEFFICIENCY_BYPROJECTBUTTON", .Caption = "Export to Excel", .Height = 29, .DefaultTabStop = False}
      ExportProjectEfficiency_ByProjectButton.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ' The pairing of this button with ProjectEfficiencyGrid rests on naming alone. No statement
      ' here gives a button a reference to a grid or a tab, so renaming one of them does not
      ' update the others.
      ExportProjectEfficiencyButton = New Buttons.Button With {.Name = "EXPORTPROJECTEFFICIENCYBUTTON", .Caption = "Export to Excel", .Height = 29, .DefaultTabStop = False}
      ExportProjectEfficiencyButton.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ' The range bounds are given as text literals and are identical on both pickers. The display
      ' pattern is a .NET custom format: a two-digit day, the current culture's abbreviated month
      ' name, and a four-digit year. The CompletedDate grid columns use the same pattern, so
      ' filter dates and grid dates read alike. Nothing here links the two pickers, so a From
      ' value later than the To value is not prevented at this point.
      DateFromFilterDatePicker = New DateTimePickers.DatePicker With {.Name = "DateFromFilterDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
      DateFromFilterDatePicker.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      DateFromFilterDatePicker_Label = New Labels.Label With {.Caption = "Date From:"}
      DateFromFilterDatePicker_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' This is a copy of the Date From picker's settings. If either picker's bounds or format
      ' change, make the same change here so the two ends of the range accept the same values and
      ' display alike.
      DateToFilterDatePicker = New DateTimePickers.DatePicker With {.Name = "DateToFilterDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
      DateToFilterDatePicker.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      DateToFilterDatePicker_Label = New Labels.Label With {.Caption = "Date To:"}
      DateToFilterDatePicker_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' Complete and Not Complete are two independent checkboxes rather than a radio pair, and
      ' nothing here links them, so both, one or neither may be checked. All four grids define
      ' hidden ISCOMPLETE and ISNOTCOMPLETE Text columns whose names match these two filters.
      IsCompleteFilterCheckBox = New CheckBoxes.CheckBox With {.Name = "IsCompleteFilterCheckBox", .Height = 23}
      IsCompleteFilterCheckBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      IsCompleteFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      IsCompleteFilterCheckBox_Label = New Labels.Label With {.Caption = "Complete?:"}
      IsCompleteFilterCheckBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      IsNotCompleteFilterCheckBox = New CheckBoxes.CheckBox With {.Name = "IsNotCompleteFilterCheckBox", .Height = 23}
      IsNotCompleteFilterCheckBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      IsNotCompleteFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      IsNotCompleteFilterCheckBox_Label = New Labels.Label With {.Caption = "Not Complete?:"}
      IsNotCompleteFilterCheckBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' TEAMMEMBERUID is a hidden Text column in all four grids. It is also the third argument
      ' passed when the by-team-member grid is built, so this filter's field is the only one that
      ' also appears in a grid constructor.
      TeamMemberUIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "TeamMemberUIDFilterComboBox", .Height = 23}
      TeamMemberUIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      TeamMemberUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      TeamMemberUIDFilterComboBox_Label = New Labels.Label With {.Caption = "Team Member:"}
      TeamMemberUIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' LOCATIONID is hidden and LOCATIONNAME is visible in all four grids. The location filter
      ' therefore matches a field in every view, unlike the office filters that follow.
      LocationIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "LocationIDFilterComboBox", .Height = 23}
      LocationIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      LocationIDFilterComboBox_Label = New Labels.Label With {.Caption = "Location:"}
      LocationIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' Every grid defines a hidden OFFICEID_SERVICELINEID column, but the visible
      ' OFFICEID_SERVICELINENAME appears only in the by-project grid and the
      ' ProjectEfficiencyGrid. In the team-member and client views, this value is filterable
      ' without being shown.
      OfficeID_ServiceLineIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "OfficeID_ServiceLineIDFilterComboBox", .Height = 23}
      OfficeID_ServiceLineIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      OfficeID_ServiceLineIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      OfficeID_ServiceLineIDFilterComboBox_Label = New Labels.Label With {.Caption = "Office ID Service Line:"}
      OfficeID_ServiceLineIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' OFFICEID, like the service-line ID above, is hidden in all four grids. OFFICENAME is
      ' visible only in the by-project grid and ProjectEfficiencyGrid.
      OfficeIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "OfficeIDFilterComboBox", .Height = 23}
      OfficeIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      OfficeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      OfficeIDFilterComboBox_Label = New Labels.Label With {.Caption = "Office:"}
      OfficeIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' This checkbox matches ISTEAMMEMBERACTIVE. Every grid shows that field as a CheckBox column
      ' 60 wide and centred, with ReadOnly permission.
      IsTeamMemberActiveFilterCheckBox = New CheckBoxes.CheckBox With {.Name = "IsTeamMemberActiveFilterCheckBox", .Height = 23}
      IsTeamMemberActiveFilterCheckBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      IsTeamMemberActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      IsTeamMemberActiveFilterCheckBox_Label = New Labels.Label With {.Caption = "Team Member Active?:"}
      IsTeamMemberActiveFilterCheckBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' Job title group and parent user group filters exist twice, once with the ByTeamMember_
      ' prefix and once with ByClient_, as separate controls that each hold their own selection.
      ' Hidden JOBTITLEGROUPID and PARENTUSERGROUPID columns are defined only in the team-member
      ' and client grids, so these four combos find matching fields in just those two.
      ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox", .Height = 23}
      ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox_Label = New Labels.Label With {.Caption = "Job Title Group:"}
      ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox", .Height = 23}
      ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox_Label = New Labels.Label With {.Caption = "Parent User Group:"}
      ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' This combo is distinct from the unprefixed ProjectEfficiency_ClientIDFilterComboBox and
      ' from the ByProject_ one, although all three labels read "Client:". The team-member grid
      ' defines no CLIENTID column, so no team-member filter matches it.
      ProjectEfficiency_ByClient_ClientIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ProjectEfficiency_ByClient_ClientIDFilterComboBox", .Height = 23}
      ProjectEfficiency_ByClient_ClientIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ProjectEfficiency_ByClient_ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      ProjectEfficiency_ByClient_ClientIDFilterComboBox_Label = New Labels.Label With {.Caption = "Client:"}
      ProjectEfficiency_ByClient_ClientIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox", .Height = 23}
      ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox_Label = New Labels.Label With {.Caption = "Job Title Group:"}
      ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox", .Height = 23}
      ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox_Label = New Labels.Label With {.Caption = "Parent User Group:"}
      ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' The by-project client and project combos repeat the captions of the unprefixed pair
      ' created near the top. With matching captions, only the field and Name strings tell the
      ' copies apart when the screen is maintained.
      ProjectEfficiency_ByProject_ClientIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ProjectEfficiency_ByProject_ClientIDFilterComboBox", .Height = 23}
      ProjectEfficiency_ByProject_ClientIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ProjectEfficiency_ByProject_ClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      ProjectEfficiency_ByProject_ClientIDFilterComboBox_Label = New Labels.Label With {.Caption = "Client:"}
      ProjectEfficiency_ByProject_ClientIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ProjectEfficiency_ByProject_ProjectIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "ProjectEfficiency_ByProject_ProjectIDFilterComboBox", .Height = 23}
      ProjectEfficiency_ByProject_ProjectIDFilterComboBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
      ProjectEfficiency_ByProject_ProjectIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
      ProjectEfficiency_ByProject_ProjectIDFilterComboBox_Label = New Labels.Label With {.Caption = "Project:"}
      ProjectEfficiency_ByProject_ProjectIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"

      ' ProjectEfficiency_ByTeamMemberGrid (ProjectEfficiency_ByTeamMemberList)
      ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' All four grids begin with the same six system columns: ISVALID, HASCHANGED, ISDELETED,
      ' ERRORFLAG, ERRORBUTTON and ERRORTEXT. Each is ColumnType.System with Hidden permission.
      ' Each passes Nothing in the position where field columns give the "Project Efficiency
      ' Hours" group. Every GridColumn here is a new object created for its own grid, so changing
      ' a column in one grid leaves the others as they are.
      ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' ERRORBUTTON is the only system column with a width (21) and a pin (left). The other five
      ' leave width Nothing and pin None. Every grid defines this column with the same values, so
      ' error columns look the same across all four views.
      ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The hidden field columns, from IsComplete through TeamMemberUID, differ from system
      ' columns in two ways. They are ColumnType.Text, and they pass the security group. Like
      ' system columns, they have Hidden permission and no caption or width. Their names match the
      ' filter controls' fields, such as ISCOMPLETE for IsCompleteFilterCheckBox.
      ProjectEfficiency_ByTeamMemberGrid_Columns.IsComplete = New Grids.GridColumn("ISCOMPLETE", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.IsNotComplete = New Grids.GridColumn("ISNOTCOMPLETE", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.JobTitleGroupID = New Grids.GridColumn("JOBTITLEGROUPID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.LocationID = New Grids.GridColumn("LOCATIONID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.OfficeID = New Grids.GridColumn("OFFICEID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.OfficeID_ServiceLineID = New Grids.GridColumn("OFFICEID_SERVICELINEID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.ParentUserGroupID = New Grids.GridColumn("PARENTUSERGROUPID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.TeamMemberUID = New Grids.GridColumn("TEAMMEMBERUID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The visible descriptive columns use ColumnType.ReadOnly with ReadOnly permission. The
      ' third argument is the header text, here "Team Member". Width is left Nothing, unlike the
      ' numeric columns, which are all given 80, and the CheckBox column, given 60.
      ProjectEfficiency_ByTeamMemberGrid_Columns.TeamMemberUserDisplayName = New Grids.GridColumn("TEAMMEMBERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Team Member", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.JobTitleName = New Grids.GridColumn("JOBTITLENAME", Grids.ColumnType.ReadOnly, "Job Title", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.JobTitleGroupName = New Grids.GridColumn("JOBTITLEGROUPNAME", Grids.ColumnType.ReadOnly, "Job Title Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Hour columns share one shape. They are 80 wide, aligned MiddleRight, and pass "n1" twice.
      ' In .NET, "n1" shows one decimal place with group separators, so 1234.56 reads "1,234.6"
      ' and 12.34 reads "12.3" under an English culture. Target efficiency hours appear only in
      ' this grid's column set.
      ProjectEfficiency_ByTeamMemberGrid_Columns.TargetEfficiencyHours = New Grids.GridColumn("TARGETEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Target Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.UserGroupName = New Grids.GridColumn("USERGROUPNAME", Grids.ColumnType.ReadOnly, "User Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.LocationName = New Grids.GridColumn("LOCATIONNAME", Grids.ColumnType.ReadOnly, "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This column shows ISTEAMMEMBERACTIVE. Its CheckBox type, 60 width, MiddleCenter alignment
      ' and ReadOnly permission are repeated in all four grids.
      ProjectEfficiency_ByTeamMemberGrid_Columns.IsTeamMemberActive = New Grids.GridColumn("ISTEAMMEMBERACTIVE", Grids.ColumnType.CheckBox, "Team Member Active?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' A Separator column is 5 wide, with no caption and no security group, and has ReadOnly
      ' permission. Its name is used only as an identifier. In assignment order, this one falls
      ' between the team-member details and the hour figures.
      ProjectEfficiency_ByTeamMemberGrid_Columns.PostSeparator127768 = New Grids.GridColumn("PostSeparator127768", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The three pending breakdowns and the totals for pending, efficiency and timesheet hours
      ' are defined with identical arguments in the team-member, client and by-project grids.
      ' ProjectEfficiencyGrid uses differently named fields without the "TOTAL" prefix, so an edit
      ' here must be repeated in the other two grids, not the fourth.
      ProjectEfficiency_ByTeamMemberGrid_Columns.TotalPendingWorkableUrgentEfficiencyHours = New Grids.GridColumn("TOTALPENDINGWORKABLEURGENTEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Pending Workable Urgent Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.TotalPendingWorkableNonUrgentEfficiencyHours = New Grids.GridColumn("TOTALPENDINGWORKABLENONURGENTEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Pending Workable Non Urgent Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.TotalPendingNotWorkableEfficiencyHours = New Grids.GridColumn("TOTALPENDINGNOTWORKABLEEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Pending Not Workable Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.TotalPendingEfficiencyHours = New Grids.GridColumn("TOTALPENDINGEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Pending Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.TotalEfficiencyHours = New Grids.GridColumn("TOTALEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ' Average peer group hours, like target hours, are defined only in this grid's column set.
      ' The client and by-project grids carry neither field.
      ProjectEfficiency_ByTeamMemberGrid_Columns.AveragePeerGroupEfficiencyHours = New Grids.GridColumn("AVERAGEPEERGROUPEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Average Peer Group Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByTeamMemberGrid_Columns.TotalTimesheetHours = New Grids.GridColumn("TOTALTIMESHEETHOURS", Grids.ColumnType.ReadOnly, "Total Timesheet Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ' This Button column shows ">>", is 29 wide to match the screen's button height, and is
      ' pinned right. Its ReadWrite permission sets it apart from the data columns. The first
      ' Boolean after the permission is True here, as on every EditProjectEfficiencyButton. The
      ' name is prefixed with the grid's name so the same field in three column sets still yields
      ' distinct column names.
      ProjectEfficiency_ByTeamMemberGrid_Columns.EditProjectEfficiencyButton = New Grids.GridColumn("PROJECTEFFICIENCY_BYTEAMMEMBERGRID_EDITPROJECTEFFICIENCYBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The grid is created only after all its columns are assigned, and it receives them solely
      ' through GetType, not as objects. The third argument, TEAMMEMBERUID, names one of this
      ' set's hidden Text columns. Renaming that field means changing both strings. Apart from
      ' name, type and that third string, all four grid constructors pass identical arguments,
      ' including ReadOnly permission and the group.
      ProjectEfficiency_ByTeamMemberGrid = New Grids.Grid("ProjectEfficiency_ByTeamMemberGrid", GetType(ProjectEfficiency_ByTeamMemberGrid_Columns), "TEAMMEMBERUID", PermissionType.ReadOnly, False, False, False, False, False, False,
        "Project Efficiency Hours", False, Nothing, Nothing, Nothing, False, False)

      ' ProjectEfficiency_ByClientGrid (ProjectEfficiency_ByClientList)
      ProjectEfficiency_ByClientGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The client grid repeats the system columns exactly. Because each column is a fresh object
      ' built inline, copying a column to another grid means copying its whole constructor call.
      ProjectEfficiency_ByClientGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' CLIENTID is listed first among this grid's hidden Text columns and is the string this grid
      ' passes as its third constructor argument. The team-member grid has no such column.
      ProjectEfficiency_ByClientGrid_Columns.ClientID = New Grids.GridColumn("CLIENTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.IsComplete = New Grids.GridColumn("ISCOMPLETE", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.IsNotComplete = New Grids.GridColumn("ISNOTCOMPLETE", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.JobTitleGroupID = New Grids.GridColumn("JOBTITLEGROUPID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.LocationID = New Grids.GridColumn("LOCATIONID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.OfficeID = New Grids.GridColumn("OFFICEID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.OfficeID_ServiceLineID = New Grids.GridColumn("OFFICEID_SERVICELINEID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.ParentUserGroupID = New Grids.GridColumn("PARENTUSERGROUPID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.TeamMemberUID = New Grids.GridColumn("TEAMMEMBERUID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' ClientName is the only descriptive column before the first separator, so in assignment
      ' order the client grid sets the client apart from the team-member columns. The second
      ' separator follows IsTeamMemberActive, before the totals.
      ProjectEfficiency_ByClientGrid_Columns.ClientName = New Grids.GridColumn("CLIENTNAME", Grids.ColumnType.ReadOnly, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.PostSeparator115368 = New Grids.GridColumn("PostSeparator115368", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.TeamMemberUserDisplayName = New Grids.GridColumn("TEAMMEMBERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Team Member", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.JobTitleName = New Grids.GridColumn("JOBTITLENAME", Grids.ColumnType.ReadOnly, "Job Title", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.JobTitleGroupName = New Grids.GridColumn("JOBTITLEGROUPNAME", Grids.ColumnType.ReadOnly, "Job Title Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.UserGroupName = New Grids.GridColumn("USERGROUPNAME", Grids.ColumnType.ReadOnly, "User Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.LocationName = New Grids.GridColumn("LOCATIONNAME", Grids.ColumnType.ReadOnly, "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.IsTeamMemberActive = New Grids.GridColumn("ISTEAMMEMBERACTIVE", Grids.ColumnType.CheckBox, "Team Member Active?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.PostSeparator127765 = New Grids.GridColumn("PostSeparator127765", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByClientGrid_Columns.TotalPendingWorkableUrgentEfficiencyHours = New Grids.GridColumn("TOTALPENDINGWORKABLEURGENTEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Pending Workable Urgent Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByClientGrid_Columns.TotalPendingWorkableNonUrgentEfficiencyHours = New Grids.GridColumn("TOTALPENDINGWORKABLENONURGENTEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Pending Workable Non Urgent Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByClientGrid_Columns.TotalPendingNotWorkableEfficiencyHours = New Grids.GridColumn("TOTALPENDINGNOTWORKABLEEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Pending Not Workable Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByClientGrid_Columns.TotalPendingEfficiencyHours = New Grids.GridColumn("TOTALPENDINGEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Pending Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByClientGrid_Columns.TotalEfficiencyHours = New Grids.GridColumn("TOTALEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ' Timesheet hours close the numeric columns in this grid. The client set has no target or
      ' average peer columns, so its totals block is two columns shorter than the team-member
      ' grid's.
      ProjectEfficiency_ByClientGrid_Columns.TotalTimesheetHours = New Grids.GridColumn("TOTALTIMESHEETHOURS", Grids.ColumnType.ReadOnly, "Total Timesheet Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ' This has the same settings as the team-member grid's edit button, including the True first
      ' Boolean. Only the grid prefix in the name differs, which keeps the column names unique
      ' across grids.
      ProjectEfficiency_ByClientGrid_Columns.EditProjectEfficiencyButton = New Grids.GridColumn("PROJECTEFFICIENCY_BYCLIENTGRID_EDITPROJECTEFFICIENCYBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This grid is built after its column set, with CLIENTID as its third argument. Its other
      ' arguments match the team-member grid's exactly.
      ProjectEfficiency_ByClientGrid = New Grids.Grid("ProjectEfficiency_ByClientGrid", GetType(ProjectEfficiency_ByClientGrid_Columns), "CLIENTID", PermissionType.ReadOnly, False, False, False, False, False, False,
        "Project Efficiency Hours", False, Nothing, Nothing, Nothing, False, False)

      ' ProjectEfficiency_ByProjectGrid (ProjectEfficiency_ByProjectList)
      ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The by-project grid repeats the same system columns. Its hidden Text columns that follow
      ' include CLIENTID, PROJECTID and TEAMMEMBERUID but not JOBTITLEGROUPID or
      ' PARENTUSERGROUPID, so the prefixed job-title and parent-group filters have no matching
      ' field here.
      ProjectEfficiency_ByProjectGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.ClientID = New Grids.GridColumn("CLIENTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.IsComplete = New Grids.GridColumn("ISCOMPLETE", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.IsNotComplete = New Grids.GridColumn("ISNOTCOMPLETE", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.LocationID = New Grids.GridColumn("LOCATIONID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.OfficeID = New Grids.GridColumn("OFFICEID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.OfficeID_ServiceLineID = New Grids.GridColumn("OFFICEID_SERVICELINEID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' PROJECTID is hidden here and in ProjectEfficiencyGrid. It is this grid's third constructor
      ' argument, which makes it the counterpart of CLIENTID in the client grid.
      ProjectEfficiency_ByProjectGrid_Columns.ProjectID = New Grids.GridColumn("PROJECTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.TeamMemberUID = New Grids.GridColumn("TEAMMEMBERUID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The client, project, complexity, service line, office, workflow type, workflow status and
      ' completed date columns are defined with identical arguments in this grid and in
      ' ProjectEfficiencyGrid. Keep both copies in step.
      ProjectEfficiency_ByProjectGrid_Columns.ClientName = New Grids.GridColumn("CLIENTNAME", Grids.ColumnType.ReadOnly, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.ProjectFullName = New Grids.GridColumn("PROJECTFULLNAME", Grids.ColumnType.ReadOnly, "Project", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.ProjectComplexityName = New Grids.GridColumn("PROJECTCOMPLEXITYNAME", Grids.ColumnType.ReadOnly, "Project Complexity", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.OfficeID_ServiceLineName = New Grids.GridColumn("OFFICEID_SERVICELINENAME", Grids.ColumnType.ReadOnly, "Office ID Service Line", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.OfficeName = New Grids.GridColumn("OFFICENAME", Grids.ColumnType.ReadOnly, "Office", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.WorkflowTypeName = New Grids.GridColumn("WORKFLOWTYPENAME", Grids.ColumnType.ReadOnly, "Workflow Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.AssignedToWorkflowStatusName = New Grids.GridColumn("ASSIGNEDTOWORKFLOWSTATUSNAME", Grids.ColumnType.ReadOnly, "Assigned To Workflow Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Completed date is 90 wide, wider than the descriptive columns, which have no set width. It
      ' stays left-aligned rather than right-aligned like the hour figures. It passes "dd MMM
      ' yyyy" twice, the same pattern as the two date pickers.
      ProjectEfficiency_ByProjectGrid_Columns.CompletedDate = New Grids.GridColumn("COMPLETEDDATE", Grids.ColumnType.ReadOnly, "Completed Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      ' In assignment order, this separator divides the project description columns from the
      ' team-member columns. The one after IsTeamMemberActive separates those from the hour
      ' totals.
      ProjectEfficiency_ByProjectGrid_Columns.PostSeparator115287 = New Grids.GridColumn("PostSeparator115287", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.TeamMemberUserDisplayName = New Grids.GridColumn("TEAMMEMBERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Team Member", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.JobTitleName = New Grids.GridColumn("JOBTITLENAME", Grids.ColumnType.ReadOnly, "Job Title", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.JobTitleGroupName = New Grids.GridColumn("JOBTITLEGROUPNAME", Grids.ColumnType.ReadOnly, "Job Title Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.UserGroupName = New Grids.GridColumn("USERGROUPNAME", Grids.ColumnType.ReadOnly, "User Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.LocationName = New Grids.GridColumn("LOCATIONNAME", Grids.ColumnType.ReadOnly, "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.IsTeamMemberActive = New Grids.GridColumn("ISTEAMMEMBERACTIVE", Grids.ColumnType.CheckBox, "Team Member Active?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.PostSeparator127766 = New Grids.GridColumn("PostSeparator127766", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.TotalPendingWorkableUrgentEfficiencyHours = New Grids.GridColumn("TOTALPENDINGWORKABLEURGENTEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Pending Workable Urgent Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.TotalPendingWorkableNonUrgentEfficiencyHours = New Grids.GridColumn("TOTALPENDINGWORKABLENONURGENTEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Pending Workable Non Urgent Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.TotalPendingNotWorkableEfficiencyHours = New Grids.GridColumn("TOTALPENDINGNOTWORKABLEEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Pending Not Workable Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.TotalPendingEfficiencyHours = New Grids.GridColumn("TOTALPENDINGEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Pending Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.TotalEfficiencyHours = New Grids.GridColumn("TOTALEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Total Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiency_ByProjectGrid_Columns.TotalTimesheetHours = New Grids.GridColumn("TOTALTIMESHEETHOURS", Grids.ColumnType.ReadOnly, "Total Timesheet Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ' This edit button matches the other two EditProjectEfficiencyButton columns, with ">>", 29
      ' wide, pinned right, ReadWrite and a True first Boolean. Only its name's grid prefix
      ' differs.
      ProjectEfficiency_ByProjectGrid_Columns.EditProjectEfficiencyButton = New Grids.GridColumn("PROJECTEFFICIENCY_BYPROJECTGRID_EDITPROJECTEFFICIENCYBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The by-project grid is built last of its block, with PROJECTID as its third argument and
      ' otherwise the same arguments as the other grids.
      ProjectEfficiency_ByProjectGrid = New Grids.Grid("ProjectEfficiency_ByProjectGrid", GetType(ProjectEfficiency_ByProjectGrid_Columns), "PROJECTID", PermissionType.ReadOnly, False, False, False, False, False, False,
        "Project Efficiency Hours", False, Nothing, Nothing, Nothing, False, False)

      ' ProjectEfficiencyGrid (ProjectEfficiency_List)
      ProjectEfficiencyGrid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' ProjectEfficiencyGrid also starts with the six shared system columns. Its hidden Text
      ' columns that follow are the longest set, adding PROJECTEFFICIENCYID and TEAMROLEID to the
      ' ID fields the by-project grid carries.
      ProjectEfficiencyGrid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.ClientID = New Grids.GridColumn("CLIENTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.IsComplete = New Grids.GridColumn("ISCOMPLETE", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.IsNotComplete = New Grids.GridColumn("ISNOTCOMPLETE", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.LocationID = New Grids.GridColumn("LOCATIONID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.OfficeID = New Grids.GridColumn("OFFICEID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.OfficeID_ServiceLineID = New Grids.GridColumn("OFFICEID_SERVICELINEID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' PROJECTEFFICIENCYID exists only in this column set and is this grid's third constructor
      ' argument. It is the one grid whose third argument is not also an ID shared with another
      ' grid.
      ProjectEfficiencyGrid_Columns.ProjectEfficiencyID = New Grids.GridColumn("PROJECTEFFICIENCYID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.ProjectID = New Grids.GridColumn("PROJECTID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.TeamMemberUID = New Grids.GridColumn("TEAMMEMBERUID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' TEAMROLEID is hidden here and its name, TEAMROLENAME, is shown after the separator below.
      ' Both fields appear only in this column set, matching the unprefixed Team Role filter.
      ProjectEfficiencyGrid_Columns.TeamRoleID = New Grids.GridColumn("TEAMROLEID", Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.ClientName = New Grids.GridColumn("CLIENTNAME", Grids.ColumnType.ReadOnly, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.ProjectFullName = New Grids.GridColumn("PROJECTFULLNAME", Grids.ColumnType.ReadOnly, "Project", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.ProjectComplexityName = New Grids.GridColumn("PROJECTCOMPLEXITYNAME", Grids.ColumnType.ReadOnly, "Project Complexity", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.OfficeID_ServiceLineName = New Grids.GridColumn("OFFICEID_SERVICELINENAME", Grids.ColumnType.ReadOnly, "Office ID Service Line", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.OfficeName = New Grids.GridColumn("OFFICENAME", Grids.ColumnType.ReadOnly, "Office", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.WorkflowTypeName = New Grids.GridColumn("WORKFLOWTYPENAME", Grids.ColumnType.ReadOnly, "Workflow Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.AssignedToWorkflowStatusName = New Grids.GridColumn("ASSIGNEDTOWORKFLOWSTATUSNAME", Grids.ColumnType.ReadOnly, "Assigned To Workflow Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.CompletedDate = New Grids.GridColumn("COMPLETEDDATE", Grids.ColumnType.ReadOnly, "Completed Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      ' In assignment order, this separator puts the team role ahead of the team-member details.
      ' Only this grid shows a team role.
      ProjectEfficiencyGrid_Columns.PostSeparator115203 = New Grids.GridColumn("PostSeparator115203", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.TeamRoleName = New Grids.GridColumn("TEAMROLENAME", Grids.ColumnType.ReadOnly, "Team Role", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.TeamMemberUserDisplayName = New Grids.GridColumn("TEAMMEMBERUSERDISPLAYNAME", Grids.ColumnType.ReadOnly, "Team Member", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.JobTitleName = New Grids.GridColumn("JOBTITLENAME", Grids.ColumnType.ReadOnly, "Job Title", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.JobTitleGroupName = New Grids.GridColumn("JOBTITLEGROUPNAME", Grids.ColumnType.ReadOnly, "Job Title Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.UserGroupName = New Grids.GridColumn("USERGROUPNAME", Grids.ColumnType.ReadOnly, "User Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.LocationName = New Grids.GridColumn("LOCATIONNAME", Grids.ColumnType.ReadOnly, "Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.IsTeamMemberActive = New Grids.GridColumn("ISTEAMMEMBERACTIVE", Grids.ColumnType.CheckBox, "Team Member Active?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.PostSeparator127763 = New Grids.GridColumn("PostSeparator127763", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Tax year count uses the same 80 width, right alignment and "n1" formats as the hour
      ' columns. A whole count of 3 therefore displays as "3.0" under an English culture.
      ProjectEfficiencyGrid_Columns.TaxYearCount = New Grids.GridColumn("TAXYEARCOUNT", Grids.ColumnType.ReadOnly, "Tax Year Count", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ' Form quantity is set up like a text column. It has no width, MiddleLeft alignment and no
      ' format strings, unlike TaxYearCount beside it, so its values display without the "n1"
      ' rounding and grouping.
      ProjectEfficiencyGrid_Columns.FormQty = New Grids.GridColumn("FORMQTY", Grids.ColumnType.ReadOnly, "Form Qty", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.EfficiencyHours = New Grids.GridColumn("EFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ' In assignment order, this separator divides the tax-year, form and efficiency figures from
      ' the pending breakdown and notes.
      ProjectEfficiencyGrid_Columns.PostSeparator115205 = New Grids.GridColumn("PostSeparator115205", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The pending breakdown here uses fields without the "TOTAL" prefix, such as
      ' PENDINGWORKABLEURGENTEFFICIENCYHOURS, so these are separate fields from the totals in the
      ' other three grids. Completed efficiency hours appear only in this grid.
      ProjectEfficiencyGrid_Columns.PendingWorkableUrgentEfficiencyHours = New Grids.GridColumn("PENDINGWORKABLEURGENTEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Pending Workable Urgent Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiencyGrid_Columns.PendingWorkableNonUrgentEfficiencyHours = New Grids.GridColumn("PENDINGWORKABLENONURGENTEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Pending Workable Non Urgent Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiencyGrid_Columns.PendingNotWorkableEfficiencyHours = New Grids.GridColumn("PENDINGNOTWORKABLEEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Pending Not Workable Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiencyGrid_Columns.CompletedEfficiencyHours = New Grids.GridColumn("COMPLETEDEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Completed Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ' Short notes and notes are ReadOnly text columns with no width or format. They are the only
      ' free-text columns among the four grids.
      ProjectEfficiencyGrid_Columns.ShortNotes = New Grids.GridColumn("SHORTNOTES", Grids.ColumnType.ReadOnly, "Short Notes", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ProjectEfficiencyGrid_Columns.Notes = New Grids.GridColumn("NOTES", Grids.ColumnType.ReadOnly, "Notes", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This is the only separator whose name starts with "Pre". In assignment order, it sits
      ' before the override and composite hours and after the notes.
      ProjectEfficiencyGrid_Columns.PreSeparator115213 = New Grids.GridColumn("PreSeparator115213", Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Override and composite efficiency hours use the standard hour shape: 80 wide,
      ' right-aligned, "n1". They exist only in this column set.
      ProjectEfficiencyGrid_Columns.OverrideEfficiencyHours = New Grids.GridColumn("OVERRIDEEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Override Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ProjectEfficiencyGrid_Columns.CompositeEfficiencyHours = New Grids.GridColumn("COMPOSITEEFFICIENCYHOURS", Grids.ColumnType.ReadOnly, "Composite Efficiency Hours", 80, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n1", "n1", Nothing)
      ' This is the only grid with two Button columns. Both are ">>", 29 wide, pinned right and
      ' ReadWrite. This one passes False as the first Boolean after the permission, while
      ' EditProjectEfficiencyButton below passes True. When copying one to make the other, that
      ' value must be changed as well as the name.
      ProjectEfficiencyGrid_Columns.EditProjectButton = New Grids.GridColumn("PROJECTEFFICIENCYGRID_EDITPROJECTBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' This edit button carries the same arguments as the three other EditProjectEfficiencyButton
      ' columns, keeping the efficiency-edit column alike across every grid.
      ProjectEfficiencyGrid_Columns.EditProjectEfficiencyButton = New Grids.GridColumn("PROJECTEFFICIENCYGRID_EDITPROJECTEFFICIENCYBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "Project Efficiency Hours",
        Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' ProjectEfficiencyGrid is built last of the four, with PROJECTEFFICIENCYID as its third
      ' argument and otherwise the arguments shared by every grid here.
      ProjectEfficiencyGrid = New Grids.Grid("ProjectEfficiencyGrid", GetType(ProjectEfficiencyGrid_Columns), "PROJECTEFFICIENCYID", PermissionType.ReadOnly, False, False, False, False, False, False,
        "Project Efficiency Hours", False, Nothing, Nothing, Nothing, False, False)

      ' The tab strip is created after all four tabs because the list captures their current
      ' references. Built earlier, it would hold Nothing entries instead of tabs. The list order
      ' is team member, client, project, actions. The second argument reuses the first tab's Name
      ' constant, so the tab it names is also in the list.
      Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({ProjectEfficiency_ByTeamMemberTab, ProjectEfficiency_ByClientTab, ProjectEfficiency_ByProjectTab, ProjectEfficiencyTab}), TAB_PROJECTEFFICIENCY_BYTEAMMEMBER)
      ' This call uses both Tabs, assigned on the line above, and _cfg, assigned at the start.
      ' Moving it before either assignment would pass Nothing or call a member on Nothing.
      Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

  End Class

End Namespace
