' Builds every control for a list screen of extension types, with all construction done in the
' constructor and exposed through public properties for the screen to lay out and wire up. The
' flow runs in order: header labels, then filter panel controls and their permissions, then the
' grid tab and its Save and Cancel buttons, then the filter inputs, then the grid column
' definitions. Columns are stored in shared properties of a nested structure, which the Grid
' receives by type, so the columns are assigned before the Grid is created. The TabStrip is built
' last from the grid tab, then gets key handlers from the configuration.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos

Namespace ExtensionType.List
    ''' <summary>
    ''' Only the three header labels are reached through IFields; every other control is a plain
    ''' public property that callers must reach through this class directly.
    ''' </summary>
    Public Class Fields
        Implements IFields

        'Constructor Variables
        Private ReadOnly _cfg As Configuration

        'Boiler Plate
        Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' The filter panel has two pairs of buttons: Filter and Clear act on the filter inputs,
        ''' and Collapse and Expand switch between the two "Filters" labels.
        ''' </summary>
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label

        Public Property FilterPanelCollapseButton As Buttons.Button
        Public Property FilterPanelExpandButton As Buttons.Button


        ''' <summary>
        ''' Starts with an empty caption; it takes part in the same dynamic permission scheme as the
        ''' filter labels.
        ''' </summary>
        Public Property Filter_ValidationLabel As Labels.Label

        ''' <summary>
        ''' A nullable Integer set by its initializer before the constructor body runs, so callers
        ''' may overwrite it or set it to Nothing after construction.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4724

        ''' <summary>
        ''' Assigned last in the constructor, because it is built from GridTab, which must already
        ''' exist.
        ''' </summary>
        Public Property Tabs As TabStrip

        Public Property GridTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property GridSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property GridCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Each filter input is paired with a label property; all six use DynamicRequired design
        ''' permissions, and only the tax authority combo box is marked required.
        ''' </summary>
        Public Property TaxAuthorityIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property TaxAuthorityIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property FilterProjectTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        Public Property FilterProjectTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property IsActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property Grid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Holds only Shared properties, so every instance of Fields reassigns the same column
        ''' objects, and all instances see whichever set was built last. The Grid gets this
        ''' structure through GetType, not as an instance, so it can only reach the columns through
        ''' these shared members.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' Bookkeeping columns for row validity, change, deletion and error state; they are
            ''' read-only string columns with no caption.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' Key and foreign-key columns are read-only integer columns named with the data-layer
            ''' field constants, so their names match the fields of the bound records.
            ''' </summary>
            Public Shared Property ExtensionTypeID As GridColumn
            Public Shared Property FilterProjectTypeID As GridColumn
            Public Shared Property TaxAuthorityID As GridColumn
            ''' <summary>
            ''' The editable columns and the two button columns all carry the "Project Data Admin"
            ''' security group.
            ''' </summary>
            Public Shared Property ExtensionTypeName As GridColumn
            Public Shared Property ExtensionDueMonthID As GridColumn
            Public Shared Property ExtensionDueDay As GridColumn
            Public Shared Property ExtensionDueYearOffset As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property ViewProjectTypeButton As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure

        ''' <summary>
        ''' The order of steps matters in two places: the columns must be set before the Grid is
        ''' built, and GridTab must exist before the TabStrip is built.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Extension Types"
            }

            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The caption is read once from the current user at construction, for example "Jane
            ' Smith - Admin", so a later change of user or role does not update it. AutoSize is
            ' off, so the label keeps its laid-out width and right-aligns the text at the top.
            HeaderPanelUserInfoLabel = New Labels.Label With {
                .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            FilterPanelExpandedFilterLabel = New Labels.Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }

            ' Same caption and font as the expanded label, but drawn vertically, which suits the
            ' narrow strip left when the panel is collapsed.
            FilterPanelCollapsedFilterLabel = New Labels.Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            ' Collapse and expand are separate buttons with "<<" and ">>" captions, both at the
            ' 29-pixel height used by every button here.
            FilterPanelCollapseButton = New Buttons.Button With {
                .Caption = "<<",
                .Height = 29
            }

            FilterPanelExpandButton = New Buttons.Button With {
                .Caption = ">>",
                .Height = 29
            }

            ' The ampersand follows the WinForms mnemonic convention, so F here and l in "C&lear"
            ' become the access keys; Clear uses l, so it does not clash with Cancel's C.
            FilterPanelFilterButton = New Buttons.Button With {
                .Caption = "&Filter",
                .Height = 29
            }

            FilterPanelClearButton = New Buttons.Button With {
                .Caption = "C&lear",
                .Height = 29
            }

            ' Three-argument Color.FromArgb yields an opaque colour with red 255, green 247 and
            ' blue 91; the caption is 8-point and bold.
            Filter_ValidationLabel = New Labels.Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' Only the labels built here get DynamicRequired; the four filter panel buttons keep
            ' whatever permission type they were given by default.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DynamicRequired
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.DynamicRequired
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.DynamicRequired


            ' The Name "Grid" is the same string passed as the second argument to the TabStrip at
            ' the end of the constructor, so the two must be kept in step if either changes.
            GridTab = New RalnoRo.WinForms.Layout.Tabs.Tab With {
                .Name = "Grid",
                .Caption = "Extension Types"
            }

            ' Gives the tab the same security group as the Save button, the Grid and the editable
            ' columns.
            GridTab.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' Cancel has an explicit Name while Save has none; both have DefaultTabStop off, so
            ' they are left out of the default tab order.
            GridCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Save is the only button flagged IsDataAction, and it also carries the "Project Data
            ' Admin" security group.
            GridSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            GridSaveButton.ControlPermissions.SecurityGroup = "Project Data Admin"

            ' The only filter with IsRequired set; its label shows a trailing asterisk to match.
            TaxAuthorityIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "TaxAuthorityIDFilterComboBox",
            .IsRequired = True,
            .IsFilter = True,
            .Height = 23
            }
            TaxAuthorityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DynamicRequired
            TaxAuthorityIDFilterComboBox_Label = New Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Tax Authority: *"
            }
            TaxAuthorityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DynamicRequired
            ' Optional filter, so its label has no asterisk.
            FilterProjectTypeIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "FilterProjectTypeIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
            }
            FilterProjectTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.DynamicRequired
            FilterProjectTypeIDFilterComboBox_Label = New Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Project Type:"
            }
            FilterProjectTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DynamicRequired
            ' The label caption, "Active Only?:", frames the check box as a yes/no restriction on
            ' the list.
            IsActiveFilterCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox With {
            .Name = "IsActiveFilterCheckBox",
            .IsFilter = True,
            .Height = 23
            }
            IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.DynamicRequired
            IsActiveFilterCheckBox_Label = New Labels.Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Active Only?:"
            }
            IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.DynamicRequired
            ' Columns are built positionally. In order, the arguments start with the column name,
            ' the column type, the caption, a numeric size, the pin position, and the permission
            ' type; the "Project Data Admin" group sits in the fourteenth position.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.StringColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.StringColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.StringColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.StringColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only bookkeeping column with a numeric size (21) where the others pass Nothing,
            ' and the only column pinned at None rather than Left or Right.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.StringColumn, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.StringColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ExtensionTypeID = New GridColumn(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPEID, ColumnType.IntegerColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterProjectTypeID = New GridColumn(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.FILTERPROJECTTYPEID, ColumnType.IntegerColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxAuthorityID = New GridColumn(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.TAXAUTHORITYID, ColumnType.IntegerColumn, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike every other column, this one sets the tenth argument to True and passes 25 in
            ' the eleventh position.
            Grid_Columns.ExtensionTypeName = New GridColumn(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPENAME, ColumnType.StringColumn, "Extension Type Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.DynamicRequired, False, False, False, True, 25, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A combo box column whose lookup is given by the MonthOfYear ID and month-name field
            ' constants, tying the stored month ID to a month list.
            Grid_Columns.ExtensionDueMonthID = New GridColumn(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONDUEMONTHID, ColumnType.ComboBoxColumn, "Extension Due Month", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.DynamicRequired, False, False, False, False, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, TELRAREL.Common.DAL.Silos.MonthOfYear.Fields.MONTHOFYEARID, TELRAREL.Common.DAL.Silos.MonthOfYear.Fields.MONTHNAME, Nothing, Nothing, Nothing, Nothing)
            ' Passes 0 and 2000000000 as a pair of bounds and uses "n0" for formatting, so a value
            ' such as 1234 shows with group separators and no decimals, for example "1,234" in an
            ' English culture. It is right-aligned like the year offset.
            Grid_Columns.ExtensionDueDay = New GridColumn(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONDUEDAY, ColumnType.IntegerColumn, "Extension Due Day", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.DynamicRequired, False, False, False, False, Nothing, 0, 2000000000, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The vbCrLf splits the header over two lines, "Extension Due" above "Year Offset";
            ' the bounds and format match the due-day column.
            Grid_Columns.ExtensionDueYearOffset = New GridColumn(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONDUEYEAROFFSET, ColumnType.IntegerColumn, "Extension Due" & vbCrLf & "Year Offset", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.DynamicRequired, False, False, False, False, Nothing, 0, 2000000000, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The only column that passes True in the eighteenth argument, and the only one
            ' centred, which suits a check-box cell.
            Grid_Columns.IsActive = New GridColumn(TELRAREL.Common.DAL.Silos.ExtensionType.Fields.ISACTIVE, ColumnType.BooleanColumn, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.DynamicRequired, False, False, False, False, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This button column and the delete column are the only ones pinned Left; it is the
            ' only column with True in the seventh argument.
            Grid_Columns.ViewProjectTypeButton = New GridColumn("GRID_VIEWPROJECTTYPEBUTTON", ColumnType.ButtonColumn, "Project Types >>", 121, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.DynamicRequired, True, False, False, False, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Caption "X" at size 22; it is the only column with True in the eighth argument.
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.ButtonColumn, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.DynamicRequired, False, True, False, False, Nothing, Nothing, Nothing, "Project Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' The Grid is named "Grid", takes its columns from the Grid_Columns type, and uses the
            ' EXTENSIONTYPEID field constant as its third argument. It shares the "Project Data
            ' Admin" security group with the Save button and the tab.
            Grid = New RalnoRo.WinForms.Controls.Grids.Grid("Grid",
                                                             GetType(Grid_Columns),
                                                             TELRAREL.Common.DAL.Silos.ExtensionType.Fields.EXTENSIONTYPEID,
                                                             PermissionType.DynamicRequired,
                                                             False,
                                                             False,
                                                             False,
                                                             False,
                                                             True,
                                                             False,
                                                             "Project Data Admin",
                                                             True,
                                                             Nothing,
                                                             Nothing,
                                                             Nothing,
                                                             False,
                                                             False)

            ' A single-tab strip; the second argument "Grid" has to match GridTab.Name, which is
            ' set to the same string above.
            Tabs = New TabStrip(New List(Of RalnoRo.WinForms.Layout.Tabs.Tab) From {GridTab},
                                "Grid")

            ' Runs after the strip is fully built, and it is the only place this class passes the
            ' stored configuration on.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

    End Class
End Namespace
