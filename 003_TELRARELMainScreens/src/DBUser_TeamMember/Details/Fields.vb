' Builds and configures every control of the user team member screen in a single constructor:
' header labels, filter panel buttons and labels, four filter combo boxes with their captions, the
' main tab with its save, cancel and selection buttons, a grid, and a tab strip. The grid's column
' definitions are written into the shared properties of the nested Grid_Columns structure before
' the grid itself is constructed and handed that structure's type. Because those column properties
' are Shared, every construction of this class replaces the definitions seen by all instances. The
' configuration passed in is stored and used once, when the tab strip's key handlers are attached
' at the very end.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports TELRAREL.Common.DAL.Silos

Namespace DBUser_TeamMember.Details

Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set only by the constructor and read only when the tab strip is given its custom key
    ''' handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only the three header labels satisfy IFields; every other property here is a plain public
    ''' property with no interface clause.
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
    ''' Nullable, but the constructor always assigns it a fixed value, so it is never Nothing after
    ''' construction unless a caller clears it.
    ''' </summary>
    Public Property AppScreenID As Integer?
    Public Property Tabs As TabStrip
    Public Property MainTab As Tab
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property Main_SelectAllButton As Button
    Public Property Main_DeselectAllButton As Button
    Public Property TeamMemberUIDFilterComboBox As ComboBox
    Public Property TeamMemberUIDFilterComboBox_Label As Label
    Public Property NewLeaveApproverUIDFilterComboBox As ComboBox
    Public Property NewLeaveApproverUIDFilterComboBox_Label As Label
    Public Property NewAlternativeLeaveApproverUIDFilterComboBox As ComboBox
    Public Property NewAlternativeLeaveApproverUIDFilterComboBox_Label As Label
    Public Property NewCoachUIDFilterComboBox As ComboBox
    Public Property NewCoachUIDFilterComboBox_Label As Label
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

    Public Sub New(configuration As Configuration)

        AppScreenID = 5517
        _cfg = configuration

        HeaderPanelTitleLabel = New Label() With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "User Team Members"
        }
        HeaderPanelSubTitleLabel = New Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12),
            .ForeColor = System.Drawing.Color.Yellow
        }
        ' The caption is computed once, here, by joining the current user's DisplayName and
        ' UserRole with " - ", so a display name "X" and role "Y" give "X - Y"; it does not follow
        ' later changes to the current user.
        HeaderPanelUserInfoLabel = New Label() With {
            .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25),
            .ForeColor = System.Drawing.Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight
        }
        FilterPanelExpandedFilterLabel = New Label() With {
            .Caption = "Filters",
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = System.Drawing.Color.White
        }
        ' Same caption, font and colour as the expanded label; only the vertical text orientation
        ' differs, so keep the two captions in step when editing one.
        FilterPanelCollapsedFilterLabel = New Label() With {
            .Caption = "Filters",
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = System.Drawing.Color.White,
            .TextOrientation = Orientation.Vertical
        }
        FilterPanelCollapseButton = New Button() With {
            .Caption = "<<",
            .Height = 29
        }
        FilterPanelExpandButton = New Button() With {
            .Caption = ">>",
            .Height = 29
        }
        FilterPanelFilterButton = New Button() With {
            .Caption = "&Filter",
            .Height = 29
        }
        FilterPanelClearButton = New Button() With {
            .Caption = "C&lear",
            .Height = 29
        }
        ' Starts with an empty caption; the colour is built from three explicit byte components,
        ' each converted to Integer, as FromArgb's RGB overload expects.
        Filter_ValidationLabel = New Label() With {
            .Caption = "",
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8, True),
            .ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(91, Byte), Integer))
        }

        ' Only the filter panel labels get the ScreenDefault design permission here; the header
        ' labels and the four filter panel buttons are left with whatever their default permission
        ' is.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ScreenDefault
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ScreenDefault
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ScreenDefault

        ' The Name "Main" is the same string later passed to the TabStrip constructor, so renaming
        ' this tab means changing both places.
        MainTab = New Tab() With {
            .Name = "Main",
            .Caption = "Main Details"
        }
        ' The literal "User Team Members" is repeated as the security group on this tab, the save
        ' and selection buttons, the visible grid columns and the grid itself; each is a separate
        ' literal, so a rename must touch every one.
        MainTab.ControlPermissions.SecurityGroup = "User Team Members"

        ' Unlike the save button, Cancel is not marked IsDataAction and gets no security group;
        ' both have DefaultTabStop turned off.
        MainCancelButton = New Button() With {
            .Name = "CancelButton",
            .Caption = "&Cancel",
            .Height = 29,
            .DefaultTabStop = False
        }
        MainSaveButton = New Button() With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }

        ' Save, Select All and De-select All share the tab's security group, while Cancel does
        ' not.
        MainSaveButton.ControlPermissions.SecurityGroup = "User Team Members"
        ' Select All and De-select All are 23 high, matching the combo boxes, whereas the save,
        ' cancel and filter panel buttons are 29.
        Main_SelectAllButton = New Button() With {
            .Caption = "Select &All",
            .Name = "SelectAll",
            .Height = 23,
            .IsDataAction = True
        }
        Main_SelectAllButton.ControlPermissions.SecurityGroup = "User Team Members"
        Main_DeselectAllButton = New Button() With {
            .Caption = "&De-select All",
            .Name = "DeselectAll",
            .Height = 23,
            .IsDataAction = True
        }
        Main_DeselectAllButton.ControlPermissions.SecurityGroup = "User Team Members"

        ' The only filter combo marked IsRequired; the other three are optional filters.
        TeamMemberUIDFilterComboBox = New ComboBox() With {
            .Name = "TeamMemberUIDFilterComboBox",
            .IsRequired = True,
            .IsFilter = True,
            .Height = 23
        }
        TeamMemberUIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ScreenDefault
        ' The " *" suffix marks the required filter visually; it must stay consistent with
        ' IsRequired on the combo above, since the optional filters' labels carry no asterisk.
        TeamMemberUIDFilterComboBox_Label = New Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Current Team Member:" & " *"
        }
        TeamMemberUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ScreenDefault
        ' Optional filter: it sets IsFilter but not IsRequired, and its label below has no
        ' asterisk.
        NewLeaveApproverUIDFilterComboBox = New ComboBox() With {
            .Name = "NewLeaveApproverUIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        NewLeaveApproverUIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ScreenDefault
        NewLeaveApproverUIDFilterComboBox_Label = New Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "New Leave Approver:"
        }
        NewLeaveApproverUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ScreenDefault
        ' Also optional; its label shortens the name to "New Alt Leave Approver:".
        NewAlternativeLeaveApproverUIDFilterComboBox = New ComboBox() With {
            .Name = "NewAlternativeLeaveApproverUIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        NewAlternativeLeaveApproverUIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ScreenDefault
        NewAlternativeLeaveApproverUIDFilterComboBox_Label = New Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "New Alt Leave Approver:"
        }
        NewAlternativeLeaveApproverUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ScreenDefault
        ' Last of the four filter combos; like the other two optional ones, it and its label get
        ' the ScreenDefault design permission.
        NewCoachUIDFilterComboBox = New ComboBox() With {
            .Name = "NewCoachUIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }
        NewCoachUIDFilterComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ScreenDefault
        NewCoachUIDFilterComboBox_Label = New Label() With {
            .IsFilterLabel = True,
            .ForeColor = System.Drawing.Color.White,
            .Caption = "New Coach:"
        }
        NewCoachUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ScreenDefault

        ' The six COLUMN_* definitions are named by string literals rather than
        ' DBUser_TeamMemberList.Fields constants, are all TextBox columns and all Hidden, and pass
        ' Nothing for the caption.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from its siblings in two arguments: the fourth is 21 instead of Nothing, and it
        ' is pinned to the left instead of None.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The seven identifier columns from here down are Numeric, Hidden and captionless, and
        ' take their names from DBUser_TeamMemberList.Fields, so each name must match a field of
        ' that list.
        Grid_Columns.AlternativeLeaveApproverUID = New GridColumn(DBUser_TeamMemberList.Fields.ALTERNATIVELEAVEAPPROVERUID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This same DBUSERID field is also the third argument of the Grid constructor below, so
        ' the grid and this column refer to one field name.
        Grid_Columns.DBUserID = New GridColumn(DBUser_TeamMemberList.Fields.DBUSERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LeaveApproverUID = New GridColumn(DBUser_TeamMemberList.Fields.LEAVEAPPROVERUID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.NewAlternativeLeaveApproverUID = New GridColumn(DBUser_TeamMemberList.Fields.NEWALTERNATIVELEAVEAPPROVERUID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.NewCoachUID = New GridColumn(DBUser_TeamMemberList.Fields.NEWCOACHUID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.NewLeaveApproverUID = New GridColumn(DBUser_TeamMemberList.Fields.NEWLEAVEAPPROVERUID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TeamMemberUID = New GridColumn(DBUser_TeamMemberList.Fields.TEAMMEMBERUID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The four display name columns are the only ReadOnly text columns: each has a header
        ' caption, 152 in the eleventh argument and the "User Team Members" security group.
        Grid_Columns.DisplayName = New GridColumn(DBUser_TeamMemberList.Fields.DISPLAYNAME, ColumnType.TextBox, "User", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "User Team Members", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LeaveApproverDisplayName = New GridColumn(DBUser_TeamMemberList.Fields.LEAVEAPPROVERDISPLAYNAME, ColumnType.TextBox, "Leave Approver", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "User Team Members", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits this header into two lines, "Alternative" above "Leave Approver".
        Grid_Columns.AlternativeLeaveApproverDisplayName = New GridColumn(DBUser_TeamMemberList.Fields.ALTERNATIVELEAVEAPPROVERDISPLAYNAME, ColumnType.TextBox, "Alternative" & vbCrLf & "Leave Approver", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "User Team Members", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CoachDisplayName = New GridColumn(DBUser_TeamMemberList.Fields.COACHDISPLAYNAME, ColumnType.TextBox, "Coach", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, 152, Nothing, Nothing, "User Team Members", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A Separator column with 5 as its fourth argument, ReadOnly and captionless; its name is
        ' a literal rather than a list field, so it must match the Grid_Columns property of the
        ' same name.
        Grid_Columns.PreSeparator122970 = New GridColumn("PreSeparator122970", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only CheckBox column and the only data column with ScreenDefault permission; it is
        ' centred, has 60 as its fourth argument and the "Selected?" caption.
        Grid_Columns.IsSelected = New GridColumn(DBUser_TeamMemberList.Fields.ISSELECTED, ColumnType.CheckBox, "Selected?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ScreenDefault, False, False, False, False, Nothing, Nothing, Nothing, "User Team Members", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Built after every Grid_Columns property above has been assigned; the grid receives the
        ' structure's type, the DBUSERID field name, ScreenDefault permission, a run of False
        ' flags, the shared security group literal and three Nothing arguments.
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid(
                "Grid",
                GetType(Grid_Columns),
                DBUser_TeamMemberList.Fields.DBUSERID,
                RalnoRo.WinForms.Security.PermissionType.ScreenDefault,
                False, False, False, False, False, False,
                "User Team Members",
                False,
                Nothing, Nothing, Nothing,
                False, False
            )
        ' The strip holds MainTab as its only tab, and the "Main" argument matches that tab's
        ' Name.
        Tabs = New TabStrip(New List(Of Tab) From {MainTab}, "Main")
        ' Called last, after the strip exists, using the configuration stored by the constructor.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' All members are Shared properties, so the structure is never meant to carry per-instance
    ''' data; they are assigned in the Fields constructor, and a second construction overwrites the
    ''' column definitions seen through this type.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' The properties list the identifier columns alphabetically, while the constructor creates
        ''' the hidden bookkeeping columns first, then the identifiers, display names, separator and
        ''' check box.
        ''' </summary>
        Public Shared Property AlternativeLeaveApproverUID As GridColumn
        Public Shared Property DBUserID As GridColumn
        Public Shared Property LeaveApproverUID As GridColumn
        Public Shared Property NewAlternativeLeaveApproverUID As GridColumn
        Public Shared Property NewCoachUID As GridColumn
        Public Shared Property NewLeaveApproverUID As GridColumn
        Public Shared Property TeamMemberUID As GridColumn
        Public Shared Property DisplayName As GridColumn
        Public Shared Property LeaveApproverDisplayName As GridColumn
        Public Shared Property AlternativeLeaveApproverDisplayName As GridColumn
        Public Shared Property CoachDisplayName As GridColumn
        ''' <summary>
        ''' Keeps the odd name as it stands; it must match the literal name passed to its GridColumn
        ''' in the constructor.
        ''' </summary>
        Public Shared Property PreSeparator122970 As GridColumn
        Public Shared Property IsSelected As GridColumn
    End Structure
End Class
End Namespace
