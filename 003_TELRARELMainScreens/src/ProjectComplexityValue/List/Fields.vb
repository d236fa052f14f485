' Builds, in one constructor, every control for a screen that lists complexity threshold rows:
' header labels, a collapsible filter panel with a single combo-box filter, and an editable grid
' hosted on one tab. The grid's columns are first stored in the shared properties of Grid_Columns,
' and the Grid is then created from that structure's type. Editing controls are tied to the
' "Project Data Admin" security group, while the filter controls get a read-write design
' permission. The tab strip is wired to the configuration last, so the stored configuration must
' already be set.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Silos = TELRAREL.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ProjectComplexityValue.List
''' <summary>
''' Only the three header labels are bound to IFields members; every other control is reachable only
''' through this class's own properties.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept so the constructor can hand it to Tabs.UseCustomKeyHandlers after the tab strip exists.
    ''' </summary>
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
    Public Property AppScreenID As Integer?
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button
    Public Property ProjectComplexityTypeIDFilterComboBox As ComboBox
    Public Property ProjectComplexityTypeIDFilterComboBox_Label As Label
    Public Property Grid As Grid

    Public Sub New(configuration As Configuration)

        ' _cfg is assigned here, ahead of all control creation, because the final step of the
        ' constructor reads it.
        AppScreenID = 5045
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Complexity Thresholds"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is composed once, when the constructor runs, so it shows the current user's
        ' display name and role as they were at that moment, for example "Name - Role".
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' Following the usual WinForms convention, the ampersand in "&Filter", "C&lear", "&Cancel"
        ' and "&Save" marks the next letter as an access key.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption and a smaller bold font in a yellow tone, unlike the white
        ' filter captions.
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' Only the filter-side controls get a read-write design permission; the grid-side tab and
        ' save button instead name a security group.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        ' The tab's Name "Grid" is the same string passed to the TabStrip below.
        GridTab = New Tab With {.Name = "Grid", .Caption = "Complexity Thresholds"}
        GridTab.ControlPermissions.SecurityGroup = "Project Data Admin"

        GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' The cancel button gets a name and no security group, while the save button is marked as
        ' a data action and gets the same group as the tab.
        GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        GridSaveButton.ControlPermissions.SecurityGroup = "Project Data Admin"

        ProjectComplexityTypeIDFilterComboBox = New ComboBox With {.Name = "ProjectComplexityTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        ProjectComplexityTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
        ProjectComplexityTypeIDFilterComboBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Project Complexity Type:"}
        ProjectComplexityTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

        ' These six hidden check-box columns are bookkeeping columns and have no caption. They use
        ' literal names rather than silo field constants.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the other hidden columns, this one is given a width of 21 and is pinned to the
        ' left.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.CheckBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The row key column is hidden. Its field constant is also passed to the Grid as the third
        ' constructor argument.
        Grid_Columns.ProjectComplexityValueID = New GridColumn(Silos.ProjectComplexityValue.Fields.PROJECTCOMPLEXITYVALUEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Each combo column is also given the ID field and the name field of its own lookup table,
        ' ProjectComplexityType here and ProjectComplexity on the next line.
        Grid_Columns.ProjectComplexityTypeID = New GridColumn(Silos.ProjectComplexityValue.Fields.PROJECTCOMPLEXITYTYPEID, ColumnType.ComboBox, "Project Complexity Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, True, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.ProjectComplexityType.Fields.PROJECTCOMPLEXITYTYPEID, Silos.ProjectComplexityType.Fields.PROJECTCOMPLEXITYTYPENAME, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ProjectComplexityID = New GridColumn(Silos.ProjectComplexityValue.Fields.PROJECTCOMPLEXITYID, ColumnType.ComboBox, "Project Complexity", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, True, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYID, Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME, Nothing, Nothing, Nothing, Nothing)
        ' MinValue and MaxValue are built alike: a 0 to 2000000000 range, right alignment and the
        ' "n0" format, for example 1500 shown as "1,500" in an English culture. They differ only
        ' in caption and in the tenth argument, which is True here and False for MaxValue.
        Grid_Columns.MinValue = New GridColumn(Silos.ProjectComplexityValue.Fields.MINVALUE, ColumnType.Number, "Min Value", 60, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, True, Nothing, 0, 2000000000, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        Grid_Columns.MaxValue = New GridColumn(Silos.ProjectComplexityValue.Fields.MAXVALUE, ColumnType.Number, "Max Value", 60, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, 0, 2000000000, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
        ' The delete column uses the synthetic name "GRID_DELETEBUTTON" with caption "X" and width
        ' 22, and is pinned right so it stays at the edge opposite the error button.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Delete, "X", 22, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, True, False, False, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The Grid receives only GetType(Grid_Columns), not the column values. All twelve shared
        ' properties are therefore assigned above before this call.
        Grid = New Grid("Grid", GetType(Grid_Columns), Silos.ProjectComplexityValue.Fields.PROJECTCOMPLEXITYVALUEID, PermissionType.ReadWrite, False, False, False, False, False, False, "Project Data Admin", True, Nothing, Nothing, Nothing, False, False)
        ' The strip holds just the one grid tab, and the name "Grid" matches GridTab.Name.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' This uses the configuration captured at the top of the constructor, which is why _cfg is
        ' set before anything else.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' The column definitions are Shared, so they belong to the structure rather than to any Fields
    ''' instance. Each construction of Fields reassigns all twelve, and the last constructor to run
    ''' determines what every reader sees.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ProjectComplexityValueID As GridColumn
        Public Shared Property ProjectComplexityTypeID As GridColumn
        Public Shared Property ProjectComplexityID As GridColumn
        Public Shared Property MinValue As GridColumn
        Public Shared Property MaxValue As GridColumn
        Public Shared Property DeleteButton As GridColumn
    End Structure
End Class

End Namespace
