' Creates every control of the tax authority list screen: the header labels, the filter panel
' buttons and labels, the active-only filter checkbox, the Save and Cancel buttons, the grid's
' columns, the grid itself and a tab strip with one tab. The columns are stored in the shared
' properties of Grid_Columns before the grid is built, and the grid is handed that type.
' DataBinder uses the same Grid_Columns entries to name the bookkeeping columns it adds to the
' loaded table and to read row flags. The grid key TAXAUTHORITYID is the ID that DataBinder
' deletes by and uses to match error rows.
Imports TELRAREL.Common.DAL.Silos.TaxAuthority.Fields

Namespace TaxAuthority.List
''' <summary>
''' Builds every control of the tax-authority list screen in its constructor. Nothing here is placed on
''' a form or loaded with data.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Kept so that the tab strip's key handlers can be wired at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Properties"
    ' Header
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' The sub title is given a font and colour, but no caption here.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ' Filters
    Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' DataBinder.RefreshMainFilters enables or hides this button through its modal permission
    ''' type.
    ''' </summary>
    Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

    ' Screen Wide
    Public Property AppScreenID As Integer?

    ' Tabs 
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

    ' -- Grid Tab
    Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab

    ' -- -- Grid
    Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Refresh_Grid passes its IsChecked value to the data layer as the active-only argument, and
    ''' RefreshMainFilters sets its default.
    ''' </summary>
    Public Property IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' DataBinder reads and writes its Data, ErrorData, IsDirty, IsInsertable and save counts.
    ''' </summary>
    Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid
#End Region

    ''' <summary>
    ''' The structure has only Shared properties, so there is one set of column objects for the
    ''' whole program. Each Fields constructor replaces them, and any code that reads Grid_Columns
    ''' afterwards gets the newest ones.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' The first six columns carry per-row state rather than stored data. Refresh_Grid adds a
        ''' DataColumn of the same name for each of them except the error button.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' The error button has no data column. Refresh_Grid shows it only when a failed row is on
        ''' the grid and hides it otherwise.
        ''' </summary>
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' This is the key column. Refresh_Grid treats any failed row without a value in it as an
        ''' insert that was never stored.
        ''' </summary>
        Public Shared Property TaxAuthorityID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Grid_Save sends this value, together with the ID and the IsActive value, to the data
        ''' layer for each changed row.
        ''' </summary>
        Public Shared Property TaxAuthorityName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure

    ''' <summary>
    ''' The order of steps matters here. Every Grid_Columns property has to be set before the Grid
    ''' is created, and the tab strip comes last because it needs GridTab.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The header fonts step down from 14 for the title, to 12 for the sub title, to 8.25 for
        ' the user line.
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Tax Authorities"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' The caption is built once, here, from the current user's display name and role, joined
        ' by " - ".
        HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.25),
            .ForeColor = Color.White,
            .TextAlignment = System.Drawing.ContentAlignment.TopRight}

        FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Filters",
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White}
        ' It has the same caption as the expanded label but is drawn vertically, for the collapsed
        ' panel.
        FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Filters",
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical}
        ' The "<<" and ">>" buttons share the height of 29 that every button in this file uses.
        FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Caption = "<<",
            .Height = 29}
        FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Caption = ">>",
            .Height = 29}
        ' The ampersand marks the access key, which makes Alt+F the key for Filter and Alt+L the
        ' key for Clear.
        FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Caption = "&Filter",
            .Height = 29}
        FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Caption = "C&lear",
            .Height = 29}
        ' Starts with an empty caption and a smaller font than the panel labels.
        Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "",
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(8.0, True),
            .ForeColor = Color.FromArgb(255, 247, 91)}


        ' The filter labels, the filter checkbox and its label all get design permission None,
        ' while the data controls carry the "Project Data Admin" security group.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' The tab is named "Grid", and the TabStrip below is given the same string, so the two
        ' should be kept in step.
        GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Tax Authorities"}
        ' "Project Data Admin" is repeated on the tab, Save, the editable columns, the delete column
        ' and the Grid. The strings must match exactly, or one control ends up guarded by a
        ' different group.
        GridTab.ControlPermissions.SecurityGroup = "Project Data Admin"

        ' Cancel gets neither a security group nor the IsDataAction flag that Save has. Neither
        ' button is a default tab stop.
        GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        GridSaveButton.ControlPermissions.SecurityGroup = "Project Data Admin"

        ' IsFilter marks the checkbox as a filter control, and its label is marked with
        ' IsFilterLabel.
        IsActiveFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
        IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None
        IsActiveFilterCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Active Only?:"}
        IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

        ' The six bookkeeping columns share one argument list and differ only in name, except the
        ' error button, which has a width of 21 and is pinned left. A new bookkeeping column would
        ' follow the same pattern and need a matching DataColumn in Refresh_Grid.
        Grid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing,
                                                                                       Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly,
                                                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                       RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                       System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing,
                                                                                          Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly,
                                                                                          False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                          RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                          System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing,
                                                                                         Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly,
                                                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                         RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                         System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing,
                                                                                         Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly,
                                                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                         RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                         System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' It is pinned left, so the error indicator stays in view while the grid scrolls sideways.
        Grid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, 21,
                                                                                           Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.ViewOnly,
                                                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                           RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                           System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Grid_Save writes the data layer's UserErrorMessage into this column. When a failed row
        ' can no longer be found, Refresh_Grid shows this text from the first "*".
        Grid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, Nothing, Nothing,
                                                                                         Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly,
                                                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                         RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                         System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The bare upper-case names resolve through the Imports of the TaxAuthority DAL Fields.
        Grid_Columns.TaxAuthorityID = New RalnoRo.WinForms.Controls.Grids.GridColumn(TAXAUTHORITYID, RalnoRo.WinForms.Controls.Grids.ColumnType.Numeric, Nothing, Nothing,
                                                                                   Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.ViewOnly,
                                                                                   False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                                   RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                   System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Unlike the bookkeeping columns, it has a caption, permission None instead of ViewOnly,
        ' two of its four flags set to True, a value of 50 and the admin security group.
        Grid_Columns.TaxAuthorityName = New RalnoRo.WinForms.Controls.Grids.GridColumn(TAXAUTHORITYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.TextBox, "Tax Authority", Nothing,
                                                                                     Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None,
                                                                                     False, False, True, True, 50, Nothing, Nothing, "Project Data Admin",
                                                                                     RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                     System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' A checkbox column with a width of 60, centred in its cell, with the admin security group
        ' and one more True flag after the summary type.
        Grid_Columns.IsActive = New RalnoRo.WinForms.Controls.Grids.GridColumn(ISACTIVE, RalnoRo.WinForms.Controls.Grids.ColumnType.CheckBox, "Active?", 60,
                                                                                 Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.None,
                                                                                 False, False, True, False, Nothing, Nothing, Nothing, "Project Data Admin",
                                                                                 RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, True,
                                                                                 System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Pinned to the right, with a width of 22 and the caption "X". Its second flag is True,
        ' where the data columns have False.
        Grid_Columns.DeleteButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("GRID_DELETEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "X", 22,
                                                                                     Telerik.WinControls.UI.PinnedColumnPosition.Right, RalnoRo.WinForms.Security.PermissionType.None,
                                                                                     False, True, False, False, Nothing, Nothing, Nothing, "Project Data Admin",
                                                                                     RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                                     System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Created after every Grid_Columns property is set, from that type and with TAXAUTHORITYID.
        Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns),
                                                            TAXAUTHORITYID,
                                                            RalnoRo.WinForms.Security.PermissionType.None,
                                                            False, False, False,
                                                            False, True, False, "Project Data Admin",
                                                            True, Nothing, Nothing, Nothing, False, False)

        ' A strip with GridTab as its single tab, given "Grid" as the tab name.
        Tabs = New RalnoRo.WinForms.Layout.Tabs.TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab)({GridTab}), "Grid")
        ' Uses the configuration held in _cfg, which is why the constructor stores it before
        ' building anything.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub


End Class
End Namespace
