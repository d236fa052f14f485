' Builds every control for a workflow-status list screen: header labels, a collapsible filter
' panel, one tab with save and cancel buttons, an active-only filter checkbox, and an editable
' grid. The constructor does all the work, in order. It assigns each column to a shared property
' of the nested Grid_Columns structure. It then builds the Grid from GetType(Grid_Columns), wraps
' GridTab in a TabStrip, and passes the stored configuration to its key handlers. Because the
' column properties are Shared, every new Fields instance replaces the columns any earlier
' instance set up.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI


Namespace WorkflowStatus.List
''' <summary>
''' Implements IFields only through the three header labels. The filter, tab and grid members are
''' reached through the concrete class.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept from the constructor argument so that Tabs.UseCustomKeyHandlers can receive it once the
    ''' tab strip exists.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The three header labels are the only members tied to IFields, so a caller holding only the
    ''' interface sees just these.
    ''' </summary>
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
    ''' Nullable, but the constructor always sets it to a fixed screen number before creating any
    ''' control.
    ''' </summary>
    Public Property AppScreenID As Integer?
    Public Property Tabs As TabStrip

    Public Property GridTab As Tab
    Public Property GridSaveButton As Button
    Public Property GridCancelButton As Button
    Public Property IsActiveFilterCheckBox As CheckBox
    Public Property IsActiveFilterCheckBox_Label As Label
    Public Property Grid As Grid

    ''' <summary>
    ''' Creates the controls in dependency order. Every Grid_Columns property must be assigned
    ''' before the Grid is built, and the Grid and GridTab must exist before the TabStrip is built
    ''' and given its key handlers.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        MyBase.New()

        '--- base settings
        AppScreenID = 4642

        ' Stored early; it is used only in the constructor's last step.
        _cfg = configuration

        '-- Header
        HeaderPanelTitleLabel = New Label With
                {
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White,
                    .Caption = "Workflow Status"
                }

        ' No caption is set here, so the subtitle stays blank until something else assigns one.
        HeaderPanelSubTitleLabel =
            New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' The user text is concatenated once, at construction, from WFSV.CurrentUser. AutoSize is
        ' off so that TopRight alignment places the text inside a fixed-size box.
        HeaderPanelUserInfoLabel = New Label With
                {
                    .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                    .AutoSize = False,
                    .Font = StyleHelper.GetFont(8.25, False, False),
                    .ForeColor = Color.White,
                    .TextAlignment = ContentAlignment.TopRight
                }

        '-- Filter panel - Expand/Collapse
        FilterPanelExpandedFilterLabel =
            New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}

        ' Same caption and font as the expanded label, but drawn vertically so it fits the narrow
        ' strip shown when the panel is collapsed.
        FilterPanelCollapsedFilterLabel =
            New Label _
            With {
                .Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

        ' ReSharper disable once UseObjectOrCollectionInitializer
        Dim btCollapse = New Button With {.Caption = "<<"}
        btCollapse.Height = 29
        FilterPanelCollapseButton = btCollapse

        ' ReSharper disable once UseObjectOrCollectionInitializer
        Dim btExpand = New Button With {.Caption = ">>"}
        btExpand.Height = 29
        FilterPanelExpandButton = btExpand

        ' ReSharper disable once UseObjectOrCollectionInitializer
        Dim btFilter = New Button With {.Caption = "&Filter"}
        ' The ampersand follows the Windows access-key convention, so the next letter is the
        ' mnemonic: F here and l in "C&lear".
        btFilter.Height = 29
        FilterPanelFilterButton = btFilter

        ' ReSharper disable once UseObjectOrCollectionInitializer
        Dim btClear = New Button With {.Caption = "C&lear"}
        btClear.Height = 29
        FilterPanelClearButton = btClear

        ' Starts with an empty caption, so nothing shows until a validation message is written
        ' into it. The colour is given as explicit ARGB values rather than a named colour.
        Filter_ValidationLabel = New Label With
                {
                    .Caption = "",
                    .Font = StyleHelper.GetFont(8, True, False),
                    .ForeColor = Color.FromArgb(255, 247, 91)
                }

        ' These three filter labels get the Default design permission explicitly. The collapse,
        ' expand, filter and clear buttons get no permission setting here.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Default
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Default
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Default

        '######## TABS ########

        '-- Grid Tab
        GridTab = New Tab With {.Name = "Grid", .Caption = "Workflow Status"}
        ' The group string "Project Data Admin" is repeated on this tab, the save button, most
        ' grid columns and the grid itself. Renaming the group means changing every occurrence.
        GridTab.ControlPermissions.SecurityGroup = "Project Data Admin"

        ' ReSharper disable once UseObjectOrCollectionInitializer
        Dim btGridCancel = New Button With {.Name = "CancelButton", .Caption = "&Cancel"}
        ' DefaultTabStop is turned off for both grid buttons, with Cancel identified by its Name
        ' rather than a data-action flag.
        btGridCancel.Height = 29
        btGridCancel.DefaultTabStop = False
        GridCancelButton = btGridCancel

        ' ReSharper disable once UseObjectOrCollectionInitializer
        Dim btGridSave = New Button With {.IsDataAction = True, .Caption = "&Save"}
        ' Save is the only button marked IsDataAction, and it carries the same security group as
        ' the tab.
        btGridSave.Height = 29
        btGridSave.DefaultTabStop = False
        GridSaveButton = btGridSave
        GridSaveButton.ControlPermissions.SecurityGroup = "Project Data Admin"

        ' ReSharper disable once UseObjectOrCollectionInitializer
        Dim btFilterActiveOnly = New CheckBox With {.Name = "IsActiveFilterCheckBox"}
        ' IsFilter and IsFilterLabel pair this checkbox with its label below. A Height of 23
        ' differs from the buttons' 29.
        btFilterActiveOnly.IsFilter = True
        btFilterActiveOnly.Height = 23
        IsActiveFilterCheckBox = btFilterActiveOnly
        IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Default

        ' ReSharper disable once UseObjectOrCollectionInitializer
        Dim btFilterActiveOnlyLabel = New Label
        btFilterActiveOnlyLabel.IsFilterLabel = True
        btFilterActiveOnlyLabel.ForeColor = Color.White
        btFilterActiveOnlyLabel.Caption = "Active Only?:"
        IsActiveFilterCheckBox_Label = btFilterActiveOnlyLabel
        IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Default

        '-- Grid columns :: WorkflowStatus

        '### SYSTEM RELATED HIDDEN COLUMNS ################
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, , , , PermissionType.Hidden)
        ' These three system columns and the error columns are all created with
        ' PermissionType.Hidden. Empty commas skip optional constructor arguments, so the
        ' permission lands in the sixth position.
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, , , , PermissionType.Hidden)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, , , , PermissionType.Hidden)

        '### ERROR RELATED COLUMNS ########################
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, , , , PermissionType.Hidden)
        ' Unlike the other error columns, it is given a width of 21 and left pinning, yet it still
        ' carries PermissionType.Hidden.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing,
                                                         21, PinnedColumnPosition.Left, PermissionType.Hidden)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, , , , PermissionType.Hidden)

        '### VISIBLE COLUMNS ##############################
        '-- Hidden --
        Grid_Columns.SortOrder = New GridColumn(Silos.WorkflowStatus.Fields.SORTORDER, ColumnType.IntegerUpDown, , , ,
                                                PermissionType.Hidden)

        ' Column names come from Silos.WorkflowStatus.Fields constants, which tie each column to
        ' its data field. The system and error columns use literal strings instead.
        Grid_Columns.TrafficLightID = New GridColumn(Silos.WorkflowStatus.Fields.TRAFFICLIGHTID,
                                                     ColumnType.IntegerUpDown, , , , PermissionType.Hidden)

        '-- Editable in grid --
        Grid_Columns.WorkflowStatusID = New GridColumn(Silos.WorkflowStatus.Fields.WORKFLOWSTATUSID,
                                                       ColumnType.IntegerUpDown, , , , PermissionType.Hidden)

        ' The only text column shown to the user. It passes a header, four booleans (the last
        ' True) and 50 as positional arguments, then the security group.
        Grid_Columns.WorkflowStatusName = New GridColumn(Silos.WorkflowStatus.Fields.WORKFLOWSTATUSNAME,
                                                         ColumnType.TextBox, "Workflow Status", , , ,
                                                         False, False, False, True,
                                                         50, , , "Project Data Admin")

        ' The four checkbox columns share width 60, centred content and the security group. They
        ' differ in the boolean just before the alignment: False here and for Complete and In
        ' House, True for Active, omitted for Initial.
        Grid_Columns.IsWorkable = New GridColumn(Silos.WorkflowStatus.Fields.ISWORKABLE, ColumnType.CheckBox,
                                                 "Workable?", 60, ,
                                                 PermissionType.Default, False, False, False, False, ,
                                                 , , "Project Data Admin", , , , False, ContentAlignment.MiddleCenter)

        Grid_Columns.IsComplete = New GridColumn(Silos.WorkflowStatus.Fields.ISCOMPLETE, ColumnType.CheckBox,
                                                 "Complete?", 60, ,
                                                 PermissionType.Default, False, False, False, False, ,
                                                 , , "Project Data Admin", , , , False, ContentAlignment.MiddleCenter)

        Grid_Columns.IsInHouse = New GridColumn(Silos.WorkflowStatus.Fields.ISINHOUSE, ColumnType.CheckBox,
                                                "In House?", 60, ,
                                                PermissionType.Default, False, False, False, False, ,
                                                , , "Project Data Admin", , , ,
                                                False,
                                                ContentAlignment.MiddleCenter)

        ' The one checkbox column that passes True in the position where the other checkboxes pass
        ' False.
        Grid_Columns.IsActive = New GridColumn(Silos.WorkflowStatus.Fields.ISACTIVE, ColumnType.CheckBox,
                                               "Active?", 60, ,
                                               PermissionType.Default, False, False, False, False, ,
                                               , , "Project Data Admin", , , ,
                                               True,
                                               ContentAlignment.MiddleCenter)

        ' PermissionType.ReadOnly here, where the other checkbox columns use Default.
        Grid_Columns.IsInitial = New GridColumn(Silos.WorkflowStatus.Fields.ISINITIAL, ColumnType.CheckBox,
                                                "Initial?", 60, ,
                                                PermissionType.ReadOnly, False, False, False, False, ,
                                                , , "Project Data Admin", , , , ,
                                                ContentAlignment.MiddleCenter)

        '-- Non-Editable in grid --
        Grid_Columns.WorkflowActionStatusCount =
            New GridColumn(Silos.WorkflowStatus.Fields.WORKFLOWACTIONSTATUSCOUNT,
                           ColumnType.IntegerUpDown,
                           "No of Incoming" & ControlChars.NewLine & "Actions",
                           60, ,
                           PermissionType.ReadOnly, False, False, False, False, ,
                           , , "Project Data Admin", , , , , ContentAlignment.MiddleRight,
                           , , , "n0", "n0")

        ' Both count columns are read-only integers whose two-line headers are joined with
        ' ControlChars.NewLine. They use the standard "n0" .NET format, so 1234 shows with a group
        ' separator and no decimals, for example "1,234" under an English culture.
        Grid_Columns.WorkflowActionAssignToStatusCount =
            New GridColumn(Silos.WorkflowStatus.Fields.WORKFLOWACTIONASSIGNTOSTATUSCOUNT,
                           ColumnType.IntegerUpDown,
                           "No of Outgoing" & ControlChars.NewLine & "Actions",
                           60, ,
                           PermissionType.ReadOnly, False, False, False, False, ,
                           , , "Project Data Admin", , , , , ContentAlignment.MiddleRight,
                           , , , "n0", "n0")

        '### COLUMN BUTTONS ###############################
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON",
                                                   ColumnType.Button, "X",
                                                   22,
                                                   PinnedColumnPosition.Right,
                                                   PermissionType.Default, False, True, , , ,
                                                   , , "Project Data Admin")

        ' The delete button above is pinned right with width 22 and the security group. The up and
        ' down sort buttons are pinned right with width 21 and pass no permission or group. This
        ' caption is a single character made from a numeric code by Convert.ToChar.
        Grid_Columns.COLUMN_SORTORDERUPBUTTON = New GridColumn("COLUMN_SORTORDERUPBUTTON",
                                                               ColumnType.Button, Convert.ToChar(581),
                                                               21, PinnedColumnPosition.Right)

        ' The down button uses the plain letter "V" as its caption.
        Grid_Columns.COLUMN_SORTORDERDOWNBUTTON = New GridColumn("COLUMN_SORTORDERDOWNBUTTON",
                                                                 ColumnType.Button, "V",
                                                                 21, PinnedColumnPosition.Right)

        '-- Grid :: WorkflowStatus
        Grid = New Grid("Grid",
                        GetType(Grid_Columns),
                        Silos.WorkflowStatus.Fields.WORKFLOWSTATUSID,
                        PermissionType.Default, True, False, True, False, True, False, "Project Data Admin")
        ' The Grid is built just above, keyed on WORKFLOWSTATUSID, after every column property has
        ' been assigned. The TabStrip holds only GridTab, and its "Grid" argument matches
        ' GridTab.Name. Key handlers are attached afterwards because they need the finished strip.
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")

        '--- setup custom key handler
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' The grid receives this structure's type rather than column instances. Because every property
    ''' is Shared, the columns belong to the type, so two Fields objects cannot hold different
    ''' column setups.
    ''' </summary>
    Friend Structure Grid_Columns

        '##################################################
        '### SYSTEM RELATED HIDDEN COLUMNS ################
        '##################################################
        Public Shared Property COLUMN_ISVALID As GridColumn
        ''' <summary>
        ''' COLUMN_HASCHANGED and COLUMN_ISDELETED are each filled with a Hidden text column by the
        ''' constructor.
        ''' </summary>
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn

        '##################################################
        '### ERROR RELATED COLUMNS ########################
        '##################################################
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        ''' <summary>
        ''' The only error column given an explicit width and pin position.
        ''' </summary>
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        '##################################################
        '### VISIBLE COLUMNS ##############################
        '##################################################
        '-- Hidden --
        Public Shared Property SortOrder As GridColumn

        ''' <summary>
        ''' Filled with a Hidden integer column, like SortOrder above it.
        ''' </summary>
        Public Shared Property TrafficLightID As GridColumn

        '-- Editable in grid --
        Public Shared Property WorkflowStatusID As GridColumn

        ''' <summary>
        ''' The one visible free-text column, limited by the permission and group set in the
        ''' constructor.
        ''' </summary>
        Public Shared Property WorkflowStatusName As GridColumn

        Public Shared Property IsWorkable As GridColumn

        Public Shared Property IsComplete As GridColumn

        Public Shared Property IsInHouse As GridColumn

        Public Shared Property IsActive As GridColumn

        ''' <summary>
        ''' Grouped under "Editable in grid", but the constructor assigns it
        ''' PermissionType.ReadOnly.
        ''' </summary>
        Public Shared Property IsInitial As GridColumn

        '-- Non-Editable in grid --
        Public Shared Property WorkflowActionStatusCount As GridColumn

        ''' <summary>
        ''' Read-only like WorkflowActionStatusCount, with the same "n0" display format.
        ''' </summary>
        Public Shared Property WorkflowActionAssignToStatusCount As GridColumn

        '##################################################
        '### COLUMN BUTTONS ###############################
        '##################################################
        Public Shared Property DeleteButton As GridColumn

        ''' <summary>
        ''' The up and down sort buttons are the only button columns with no security group.
        ''' </summary>
        Public Shared Property COLUMN_SORTORDERUPBUTTON As GridColumn

        ''' <summary>
        ''' The last column property. The constructor assigns it just before building the Grid.
        ''' </summary>
        Public Shared Property COLUMN_SORTORDERDOWNBUTTON As GridColumn

    End Structure

End Class
End Namespace
