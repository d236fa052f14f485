' Builds, in one constructor, every control for a screen that lists line-of-service and team-role
' pairs with an editable in-role KPI day count. The controls are header labels, a collapsible
' filter panel with two filter combo boxes, and a single tab that holds a grid with save and
' cancel buttons. The grid's column definitions live in shared properties of the nested
' Grid_Columns class. They are all assigned before the Grid is constructed with that type, and the
' tab is created before the TabStrip that receives it. Editing controls are tied to the "Project
' Data Admin" security group, and filter-panel controls are marked as design-editable.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Validation
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Helpers

Namespace ServiceLineRole.List
    ''' <summary>
    ''' Only the three header labels are reached through IFields; every other control is a plain
    ''' public property that callers must reach through this concrete type.
    ''' </summary>
    Public Class Fields
        Implements IFields

        'private 
        Private ReadOnly _cfg As Configuration
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' Nullable, but the constructor always gives it a fixed value, so it is never Nothing
        ''' right after construction.
        ''' </summary>
        Public Property AppScreenID As Integer?
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property GridSaveButton As Button
        Public Property GridCancelButton As Button

        Public Property ServiceLineIDFilterComboBox As ComboBox
        Public Property ServiceLineIDFilterComboBox_Label As Label
        Public Property TeamRoleIDFilterComboBox As ComboBox
        Public Property TeamRoleIDFilterComboBox_Label As Label
        Public Property Grid As Grid

        ''' <summary>
        ''' Grid_Columns members are Shared, so each new Fields instance overwrites the column
        ''' objects that every other instance also sees; the last one constructed wins.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            AppScreenID = 4712

            _cfg = configuration

            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "In Role KPI"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The user's display name and role are read once here, so the caption keeps those
            ' values even if the current user changes later.
            HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            ' Carries the same caption as the expanded label but runs vertically, so the text
            ' still fits when the filter panel is narrowed.
            FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}


            ' Height is set through the BaseControl view of the button rather than on the Button
            ' type itself; every button on this screen uses 29.
            Dim collapseButton As New Button() With {.Caption = "<<"}
            DirectCast(collapseButton, BaseControl).Height = 29
            FilterPanelCollapseButton = collapseButton
            Dim expandButton As New Button() With {.Caption = ">>"}
            DirectCast(expandButton, BaseControl).Height = 29
            FilterPanelExpandButton = expandButton
            ' The ampersand marks the next letter as the keyboard mnemonic, so Alt+F triggers
            ' Filter and Alt+L triggers Clear.
            Dim filterButton As New Button() With {.Caption = "&Filter"}
            DirectCast(filterButton, BaseControl).Height = 29
            FilterPanelFilterButton = filterButton
            Dim clearButton As New Button() With {.Caption = "C&lear"}
            DirectCast(clearButton, BaseControl).Height = 29
            FilterPanelClearButton = clearButton
            ' Starts with an empty caption and is filled in later with filter validation messages,
            ' shown in bold on a yellow tint.
            Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            'apply design permissions to things not specific to a slice       
            DirectCast(FilterPanelExpandedFilterLabel, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Editable
            ' Only the filter captions and the validation label get design permissions here; the
            ' filter combo boxes and their labels get theirs further down.
            DirectCast(FilterPanelCollapsedFilterLabel, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Editable
            DirectCast(Filter_ValidationLabel, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Editable

            ' The Name "Grid" must match the selected-tab string passed to the TabStrip below, so
            ' renaming one means renaming the other.
            GridTab = New Tab() With {.Name = "Grid", .Caption = "In Role KPI"}
            GridTab.ControlPermissions.SecurityGroup = "Project Data Admin"

            Dim cancelButton As New Button() With {.Name = "CancelButton", .Caption = "&Cancel"}
            DirectCast(cancelButton, BaseControl).Height = 29
            ' Taken out of the default tab order so keyboard focus moves through the grid and
            ' filters without landing on the action buttons.
            DirectCast(cancelButton, BaseControl).DefaultTabStop = False
            GridCancelButton = cancelButton
            ' Only Save is flagged as a data action and bound to the security group, while Cancel
            ' stays available to every user.
            Dim saveButton As New Button() With {.IsDataAction = True, .Caption = "&Save"}
            DirectCast(saveButton, BaseControl).Height = 29
            DirectCast(saveButton, BaseControl).DefaultTabStop = False
            GridSaveButton = saveButton
            DirectCast(GridSaveButton, BaseControl).ControlPermissions.SecurityGroup = "Project Data Admin"

            ' The control Name repeats the property name, so anything that looks the combo box up
            ' by name has to be kept in step with the property.
            Dim serviceLineComboBox As New ComboBox() With {.Name = "ServiceLineIDFilterComboBox"}
            ' IsFilter marks the combo box as a filter input, and its filter label is marked with
            ' IsFilterLabel just below; both are 23 high.
            DirectCast(serviceLineComboBox, BaseControl).IsFilter = True
            DirectCast(serviceLineComboBox, BaseControl).Height = 23
            ServiceLineIDFilterComboBox = serviceLineComboBox
            DirectCast(ServiceLineIDFilterComboBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Editable
            Dim serviceLineLabel As New Label()
            DirectCast(serviceLineLabel, BaseControl).IsFilterLabel = True
            serviceLineLabel.ForeColor = Color.White
            serviceLineLabel.Caption = "Line of Service:"
            ServiceLineIDFilterComboBox_Label = serviceLineLabel
            DirectCast(ServiceLineIDFilterComboBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Editable
            Dim teamRoleComboBox As New ComboBox() With {.Name = "TeamRoleIDFilterComboBox"}
            DirectCast(teamRoleComboBox, BaseControl).IsFilter = True
            DirectCast(teamRoleComboBox, BaseControl).Height = 23
            TeamRoleIDFilterComboBox = teamRoleComboBox
            DirectCast(TeamRoleIDFilterComboBox, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Editable
            Dim teamRoleLabel As New Label()
            DirectCast(teamRoleLabel, BaseControl).IsFilterLabel = True
            teamRoleLabel.ForeColor = Color.White
            teamRoleLabel.Caption = "Team Role:"
            TeamRoleIDFilterComboBox_Label = teamRoleLabel
            DirectCast(TeamRoleIDFilterComboBox_Label, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Editable

            'grid columns
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the other bookkeeping columns, the error button column has a width of 21 and
            ' is pinned to the left.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The three ID columns are hidden numeric columns named after data-layer field
            ' constants, so their names follow those constants and not any caption.
            Grid_Columns.ServiceLineID = New GridColumn(TELRAREL.Common.DAL.Silos.ServiceLineRole.Fields.SERVICELINEID, ColumnType.NumericTextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ServiceLineRoleID = New GridColumn(TELRAREL.Common.DAL.Silos.ServiceLineRole.Fields.SERVICELINEROLEID, ColumnType.NumericTextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TeamRoleID = New GridColumn(TELRAREL.Common.DAL.Silos.ServiceLineRole.Fields.TEAMROLEID, ColumnType.NumericTextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The two name columns are shown to users but read-only, and both carry the same
            ' security group as the grid.
            Grid_Columns.ServiceLineName = New GridColumn(TELRAREL.Common.DAL.Silos.ServiceLineRole.Fields.SERVICELINENAME, ColumnType.TextBox, "Line of Service", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TeamRoleName = New GridColumn(TELRAREL.Common.DAL.Silos.ServiceLineRole.Fields.TEAMROLENAME, ColumnType.TextBox, "Team Role", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only editable column. vbCrLf splits the header over two lines, it is
            ' right-aligned, and the "n0" strings are .NET numeric formats, so 1500 displays as
            ' "1,500" with no decimals.
            Grid_Columns.RoleKPIDays = New GridColumn(TELRAREL.Common.DAL.Silos.ServiceLineRole.Fields.ROLEKPIDAYS, ColumnType.NumericTextBox, "In Role" & vbCrLf & "KPI Days", 60, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, True, Nothing, 0, 2000000000, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Keyed on the SERVICELINEROLEID field and given GetType(Grid_Columns), so it must be
            ' built after all shared columns above have been assigned.
            Grid = New Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.ServiceLineRole.Fields.SERVICELINEROLEID, PermissionType.Editable, False, False, False, False, False, False, "Project Data Admin", False, Nothing, Nothing, Nothing, False, False)

            ' GridTab is the only tab, and "Grid" names it as the one selected by matching
            ' GridTab.Name.
            Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
            ' This needs the configuration captured earlier, which is why _cfg is set before any
            ' controls are built.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        ''' <summary>
        ''' Holds no instance state; its shared properties stay Nothing until a Fields constructor
        ''' runs, so any code that reads them first gets no columns.
        ''' </summary>
        Friend Class Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ServiceLineID As GridColumn
            Public Shared Property ServiceLineRoleID As GridColumn
            Public Shared Property TeamRoleID As GridColumn

            Public Shared Property ServiceLineName As GridColumn
            Public Shared Property TeamRoleName As GridColumn
            Public Shared Property RoleKPIDays As GridColumn
        End Class

    End Class
End Namespace
