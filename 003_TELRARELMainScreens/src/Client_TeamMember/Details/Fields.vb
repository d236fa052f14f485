' Builds every control for a client team member screen in one constructor pass: header labels, a
' collapsible filter panel with four combo box filters, grid action buttons, a single tab and a
' grid. Access rules are attached to each control as it is created, either as a design permission
' type or as the shared "Client Team Members" security group. Grid column definitions are written
' into shared properties of the nested Grid_Columns structure before the Grid is created and
' handed that structure's type. The tab strip is built last around the one tab, and the stored
' configuration is applied to it for custom key handling.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.RadioButtons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace Client_TeamMember.Details
Public Class Fields
Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Kept from the constructor; the only shown read is the UseCustomKeyHandlers call at the end
    ''' of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' The three header labels are the members that satisfy IFields; the remaining properties are
    ''' plain public properties of this class.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The filter panel controls are created in the constructor; no property here has an
    ''' initializer except AppScreenID.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label
    ''' <summary>
    ''' Nullable, and set by its initializer before the constructor body runs, so it holds this
    ''' value unless a caller assigns another value or Nothing afterwards.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5516
    ''' <summary>
    ''' Assigned last in the constructor and holds only GridTab.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button
    Public Property Grid_DeselectAllButton As Button
    Public Property Grid_SelectAllButton As Button
    ''' <summary>
    ''' Each filter combo box has a matching caption label; only the team member one is marked
    ''' required.
    ''' </summary>
    Public Property TeamMemberUIDFilterComboBox As ComboBox
    Public Property TeamMemberUIDFilterComboBox_Label As Label
    Public Property NewTaxContactUIDFilterComboBox As ComboBox
    Public Property NewTaxContactUIDFilterComboBox_Label As Label
    Public Property NewAdminUIDFilterComboBox As ComboBox
    Public Property NewAdminUIDFilterComboBox_Label As Label
    Public Property NewSalesPersonUIDFilterComboBox As ComboBox
    Public Property NewSalesPersonUIDFilterComboBox_Label As Label
    ''' <summary>
    ''' Built after every Grid_Columns property is set, with the structure's type passed in.
    ''' </summary>
    Public Property Grid As Grid

    ''' <summary>
    ''' Order matters: the column properties must be filled before the Grid line, and the tab must
    ''' exist before the TabStrip that wraps it.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        ' The title uses the largest header font, and the subtitle is given no caption, so it
        ' shows nothing until something assigns one.
        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Client Team Members"
        }
        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
        }
        ' The caption is composed once, at construction, from the current user's display name and
        ' role joined by " - ", so a name N and role R show as "N - R" and do not change if the
        ' current user changes later. AutoSize is off so the text stays right-aligned within
        ' whatever width the label is given.
        HeaderPanelUserInfoLabel = New Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25F),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }
        ' The expanded and collapsed labels share the caption; the collapsed one is drawn
        ' vertically, and the "<<" and ">>" buttons toggle between the two states.
        FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
        ' The ampersands mark access-key letters (F for Filter, L for Clear); these must stay
        ' distinct from Cancel (C), Save (S), De-select All (D) and Select All (A) on the same
        ' screen.
        FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption and is meant to be filled in while the screen runs;
        ' FromArgb with three arguments gives a fully opaque colour.
        Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)}
        ' The static filter labels and the validation label get Write design permission, the same
        ' as every filter combo box and its label below.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Write
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Write
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Write
        ' The tab's Name "Grid" is the same string the TabStrip is given as its second argument at
        ' the end of the constructor, so renaming one means renaming the other.
        Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Client Team Members"}
        ' The same group name is used for the tab, the Save, Select All and De-select All buttons,
        ' the visible grid columns and the Grid itself.
        Me.GridTab.ControlPermissions.SecurityGroup = "Client Team Members"

        ' Cancel gets no security group and is not flagged IsDataAction, unlike Save; both are
        ' left out of the default tab order.
        Me.GridCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        Me.GridSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.GridSaveButton.ControlPermissions.SecurityGroup = "Client Team Members"
        ' Select All and De-select All are shorter (23) than the panel buttons (29) and, like
        ' Save, are flagged IsDataAction.
        Me.Grid_DeselectAllButton = New Button() With {.Caption = "&De-select All", .Name = "DeselectAll", .Height = 23, .IsDataAction = True}
        Me.Grid_DeselectAllButton.ControlPermissions.SecurityGroup = "Client Team Members"
        Me.Grid_SelectAllButton = New Button() With {.Caption = "Select &All", .Name = "SelectAll", .Height = 23, .IsDataAction = True}
        Me.Grid_SelectAllButton.ControlPermissions.SecurityGroup = "Client Team Members"

        ' The only filter with IsRequired set; the trailing asterisk in its label caption mirrors
        ' that flag, while the three "New" filters stay optional.
        Me.TeamMemberUIDFilterComboBox = New ComboBox() With {.Name = "TeamMemberUIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
        Me.TeamMemberUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        Me.TeamMemberUIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Current Team Member: *"}
        Me.TeamMemberUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
        Me.NewTaxContactUIDFilterComboBox = New ComboBox() With {.Name = "NewTaxContactUIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.NewTaxContactUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        Me.NewTaxContactUIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "New Tax Contact:"}
        Me.NewTaxContactUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
        Me.NewAdminUIDFilterComboBox = New ComboBox() With {.Name = "NewAdminUIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.NewAdminUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        Me.NewAdminUIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "New Admin:"}
        Me.NewAdminUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
        Me.NewSalesPersonUIDFilterComboBox = New ComboBox() With {.Name = "NewSalesPersonUIDFilterComboBox", .IsFilter = True, .Height = 23}
        Me.NewSalesPersonUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
        Me.NewSalesPersonUIDFilterComboBox_Label = New Label() With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "New Salesperson:"}
        Me.NewSalesPersonUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write

        ' Six bookkeeping columns for validity, change, deletion and error state, all String
        ' typed, always hidden, and named by literal strings rather than data field constants.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.HideAlways, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.HideAlways, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.HideAlways, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.HideAlways, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The error button column is the only column pinned, on the left, and the only hidden
        ' column given a value in the fourth argument.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, RalnoRo.WinForms.Security.PermissionType.HideAlways, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.String, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.HideAlways, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' ID columns use the data list's field constants and the IntLookupValue type, and are
        ' always hidden; CLIENTID is also the field passed to the Grid constructor.
        Grid_Columns.ClientID = New GridColumn(TELRAREL.Common.DAL.Silos.Client_TeamMemberList.Fields.CLIENTID, RalnoRo.WinForms.Controls.Grids.ColumnType.IntLookupValue, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.HideAlways, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.NewAdminUID = New GridColumn(TELRAREL.Common.DAL.Silos.Client_TeamMemberList.Fields.NEWADMINUID, RalnoRo.WinForms.Controls.Grids.ColumnType.IntLookupValue, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.HideAlways, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.NewSalesPersonUID = New GridColumn(TELRAREL.Common.DAL.Silos.Client_TeamMemberList.Fields.NEWSALESPERSONUID, RalnoRo.WinForms.Controls.Grids.ColumnType.IntLookupValue, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.HideAlways, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.NewTaxContactUID = New GridColumn(TELRAREL.Common.DAL.Silos.Client_TeamMemberList.Fields.NEWTAXCONTACTUID, RalnoRo.WinForms.Controls.Grids.ColumnType.IntLookupValue, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.HideAlways, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TeamMemberUID = New GridColumn(TELRAREL.Common.DAL.Silos.Client_TeamMemberList.Fields.TEAMMEMBERUID, RalnoRo.WinForms.Controls.Grids.ColumnType.IntLookupValue, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.HideAlways, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The four visible display columns are read-only and take their headers from the third
        ' argument.
        Grid_Columns.ClientName = New GridColumn(TELRAREL.Common.DAL.Silos.Client_TeamMemberList.Fields.CLIENTNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 127, Nothing, Nothing, "Client Team Members", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The vbCrLf splits this header across two lines.
        Grid_Columns.TaxContactUserDisplayName = New GridColumn(TELRAREL.Common.DAL.Silos.Client_TeamMemberList.Fields.TAXCONTACTUSERDISPLAYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Tax Contact" & vbCrLf & "/ Coordinator", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 152, Nothing, Nothing, "Client Team Members", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AdminUserDisplayName = New GridColumn(TELRAREL.Common.DAL.Silos.Client_TeamMemberList.Fields.ADMINUSERDISPLAYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Admin", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 152, Nothing, Nothing, "Client Team Members", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SalesPersonUserDisplayName = New GridColumn(TELRAREL.Common.DAL.Silos.Client_TeamMemberList.Fields.SALESPERSONUSERDISPLAYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.String, "Salesperson", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, 152, Nothing, Nothing, "Client Team Members", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' A Separator-typed column placed between the read-only display columns and the selection
        ' checkbox; its name is a literal string, not a data field.
        Grid_Columns.PreSeparator122960 = New GridColumn("PreSeparator122960", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only grid column with Write permission, shown as a centred checkbox with the header
        ' "Selected?".
        Grid_Columns.IsSelected = New GridColumn(TELRAREL.Common.DAL.Silos.Client_TeamMemberList.Fields.ISSELECTED, RalnoRo.WinForms.Controls.Grids.ColumnType.BooleanCheckBox, "Selected?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, RalnoRo.WinForms.Security.PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Client Team Members", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Receives the column structure's type rather than column objects, the same key field as
        ' the ClientID column, Write permission and the shared security group.
        Me.Grid = New Grid("Grid", GetType(Grid_Columns), TELRAREL.Common.DAL.Silos.Client_TeamMemberList.Fields.CLIENTID, PermissionType.Write, False, False, False, False, False, False, "Client Team Members", False, Nothing, Nothing, Nothing, False, False)

        ' The tab list holds only GridTab, and the second argument matches that tab's Name.
        Me.Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab}), "Grid")
        ' Runs after the TabStrip exists, using the configuration saved at the start of the
        ' constructor.
        Me.Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' Every property here is Shared, so there is one set of column definitions for the whole
    ''' application; each new Fields instance reassigns all of them, replacing the objects created
    ''' by any earlier instance.
    ''' </summary>
    Friend Structure Grid_Columns
        ''' <summary>
        ''' Filled with the hidden bookkeeping columns (validity, change, deletion, error).
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' Filled with the hidden ID columns and the visible display name columns, keyed by the
        ''' data list's field constants.
        ''' </summary>
        Public Shared Property ClientID As GridColumn
        Public Shared Property NewAdminUID As GridColumn
        Public Shared Property NewSalesPersonUID As GridColumn
        Public Shared Property NewTaxContactUID As GridColumn
        Public Shared Property TeamMemberUID As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property TaxContactUserDisplayName As GridColumn
        Public Shared Property AdminUserDisplayName As GridColumn
        Public Shared Property SalesPersonUserDisplayName As GridColumn

        ''' <summary>
        ''' Filled with the separator column and the editable selection checkbox column.
        ''' </summary>
        Public Shared Property PreSeparator122960 As GridColumn
        Public Shared Property IsSelected As GridColumn

    End Structure

End Class

End Namespace
