' Creates every control for the work locations list screen: header labels, a collapsible filter
' panel with an active-only checkbox, and one tab holding an editable grid with save and cancel
' buttons. The constructor builds them all in a single pass and stores them in auto-properties,
' three of which are exposed through IFields. Grid columns live in the shared properties of a
' nested structure, and the constructor fills them before it passes that structure's type to the
' Grid constructor. The string "User Data Admin" is repeated across the tab, the save button, the
' editable columns and the grid.
Imports TELRAREL.Common
Imports TELRAREL.Common.Validators
Imports TELRAREL.Common.Validators.Cache
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Layout.Splitters
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports TELRAREL.Common.DAL.Silos

Namespace Location.List
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Builds each control once. _cfg is stored first because the last step,
    ''' Tabs.UseCustomKeyHandlers, reads it.
    ''' </summary>
    Public Sub New(configuration As RalnoRo.WinForms.Base.Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {
            .Font = Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Work Locations"
        }

        ' Starts with no caption, unlike the title label above it.
        HeaderPanelSubTitleLabel = New Label With {
            .Font = Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' The caption is fixed at construction as display name, " - ", then role, so it reads
        ' WFSV.CurrentUser right away and does not follow later changes. With AutoSize off,
        ' TopRight alignment keeps the text against the right edge of the label's fixed bounds.
        HeaderPanelUserInfoLabel = New Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = Helpers.StyleHelper.GetFont(8.25F, False, False),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        FilterPanelExpandedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White
        }
        ' Both filter labels show "Filters". This one uses vertical text, so it can stand in the
        ' narrow collapsed strip while the expanded label stays horizontal.
        FilterPanelCollapsedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
        }

        ' The collapse and expand buttons form a pair, and all four filter-panel buttons share the
        ' same 29 height so they line up.
        FilterPanelCollapseButton = New Button() With {
            .Caption = "<<",
            .Height = 29
        }

        FilterPanelExpandButton = New Button() With {
            .Caption = ">>",
            .Height = 29
        }

        ' The ampersand in a caption marks the access-key letter, as in standard WinForms
        ' captions.
        FilterPanelFilterButton = New Button() With {
            .Caption = "&Filter",
            .Height = 29
        }

        FilterPanelClearButton = New Button() With {
            .Caption = "C&lear",
            .Height = 29
        }

        ' Starts empty and uses a bold 8-point font in a custom yellow.
        Filter_ValidationLabel = New Label With {
            .Caption = "",
            .Font = Helpers.StyleHelper.GetFont(8, True, False),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }

        ' Don't show Filter_ValidationLabel in the Designer
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

        GridTab = New Tab() With {.Name = "Grid", .Caption = "Work Locations"}
        ' The same group string is used on the save button, the editable columns and the grid, so
        ' renaming the group means changing every literal.
        GridTab.ControlPermissions.SecurityGroup = "User Data Admin"

        ' The Cancel button is given an explicit Name, and like Save it is left out of the default
        ' tab order.
        GridCancelButton = New Button With {
            .Name = "CancelButton",
            .Caption = "&Cancel",
            .Height = 29,
            .DefaultTabStop = False
        }

        ' Only Save is flagged as a data action, and only Save is tied to the security group.
        GridSaveButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        GridSaveButton.ControlPermissions.SecurityGroup = "User Data Admin"

        ' IsFilter here and IsFilterLabel on the label below mark this pair as filter input rather
        ' than grid data.
        IsActiveFilterCheckBox = New CheckBox With {
            .Name = "IsActiveFilterCheckBox",
            .IsFilter = True,
            .Height = 23
        }
        ' The checkbox and its label are also hidden at design time, like the filter labels above.
        IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

        IsActiveFilterCheckBox_Label = New Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Active Only?:"}
        IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Hidden

        ' The six COLUMN_ entries have string names and no header caption, and each gets
        ' PermissionType.Full instead of the Hidden used by the data columns.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Full,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Full,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Full,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Full,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This is the only one of the six with a fourth argument (21) and a left pin, so it stays
        ' visible while the grid scrolls sideways.
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Full,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Full,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The ID column is also the key field passed to the Grid constructor, so the two must name
        ' the same field.
        Grid_Columns.LocationID = New GridColumn(DAL.Silos.Location.Fields.LOCATIONID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Full,
            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' vbCrLf splits the header over two lines. This is the only data column with a value (25)
        ' in the eleventh position.
        Grid_Columns.LocationName = New GridColumn(DAL.Silos.Location.Fields.LOCATIONNAME, ColumnType.Text, "Work Location" & vbCrLf & "Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, False, True, 25, Nothing, Nothing, "User Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' As a drop-down, it pairs TimeZone's ID field with its name field in the trailing
        ' arguments, while the column itself is bound to the location's time zone ID.
        Grid_Columns.TimeZoneID = New GridColumn(DAL.Silos.Location.Fields.TIMEZONEID, RalnoRo.WinForms.Controls.Grids.ColumnType.DropDown, "Time Zone", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, True, True, Nothing, Nothing, Nothing, "User Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            TimeZone.Fields.TIMEZONEID, TimeZone.Fields.TIMEZONENAME, Nothing, Nothing, Nothing, Nothing)

        ' Built the same way as the time zone column, pairing WorkPattern's ID and name fields.
        Grid_Columns.DefaultWorkPatternID = New GridColumn(DAL.Silos.Location.Fields.DEFAULTWORKPATTERNID, ColumnType.DropDown, "Default" & vbCrLf & "Work Pattern", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, True, True, Nothing, Nothing, Nothing, "User Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            WorkPattern.Fields.WORKPATTERNID, WorkPattern.Fields.WORKPATTERNNAME, Nothing, Nothing, Nothing, Nothing)

        ' 0 and 2000000000 sit where the other columns have Nothing, and both fit in Int32. The
        ' "n0" strings are standard .NET numeric formats: 1500 shows as "1,500" in an en-US
        ' culture, with no decimals. Right alignment suits numbers.
        Grid_Columns.DefaultLeaveAllowance = New GridColumn(DAL.Silos.Location.Fields.DEFAULTLEAVEALLOWANCE, ColumnType.Number, "Default Vacation" & vbCrLf & "(Working Days)", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, True, True, Nothing, 0, 2000000000, "User Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight,
            Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        Grid_Columns.DefaultSickLeaveAllowance = New GridColumn(DAL.Silos.Location.Fields.DEFAULTSICKLEAVEALLOWANCE, ColumnType.Number, "Default Sick Days", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, True, True, Nothing, 0, 2000000000, "User Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight,
            Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        ' This is the only column with True in the eighteenth position, and it is centered for the
        ' checkbox.
        Grid_Columns.IsActive = New GridColumn(DAL.Silos.Location.Fields.ISACTIVE, ColumnType.CheckBox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
            False, False, False, False, Nothing, Nothing, Nothing, "User Data Admin", ColumnSummaryType.None, Nothing, False, True, ContentAlignment.MiddleCenter,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The name is not a Location field, so this column carries no data. It uses the
        ' DeleteButton type, is pinned right opposite the error button, and takes the same group
        ' string.
        Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.DeleteButton, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Hidden,
            False, True, False, False, Nothing, Nothing, Nothing, "User Data Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Only the type is passed, so the grid gets its columns from Grid_Columns' shared
        ' properties. That is why every one of them is assigned above before this line.
        Dim columnList As Type = GetType(Grid_Columns)
        ' LOCATIONID is the row key, matching the LocationID column defined above.
        Grid = New Grid(NameOf(Grid), columnList, DAL.Silos.Location.Fields.LOCATIONID, PermissionType.Hidden, False, False, False, False, True, False, "User Data Admin", True, Nothing, Nothing, Nothing, False, False)

        ' A one-tab strip. The "Grid" argument matches GridTab's Name.
        Dim tabsList As New List(Of Tab)({GridTab})
        Tabs = New TabStrip(tabsList, "Grid")
        ' This depends on _cfg having been set at the top of the constructor.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' A structure holding only shared properties works as a column registry. Because the
    ''' properties are shared, each new Fields instance overwrites the columns seen by every other
    ''' instance.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn

        Public Shared Property COLUMN_HASCHANGED As GridColumn

        Public Shared Property COLUMN_ISDELETED As GridColumn

        Public Shared Property COLUMN_ERRORFLAG As GridColumn

        Public Shared Property COLUMN_ERRORBUTTON As GridColumn

        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property LocationID As GridColumn

        Public Shared Property LocationName As GridColumn

        Public Shared Property TimeZoneID As GridColumn

        Public Shared Property DefaultWorkPatternID As GridColumn

        Public Shared Property DefaultLeaveAllowance As GridColumn

        Public Shared Property DefaultSickLeaveAllowance As GridColumn

        Public Shared Property IsActive As GridColumn

        Public Shared Property DeleteButton As GridColumn
    End Structure

    ''' <summary>
    ''' Set only in the constructor and read there for the tab key handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only the three header labels are bound to IFields. The rest of the controls are reached
    ''' through the class itself.
    ''' </summary>
    Public Overloads Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Overloads Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Overloads Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Overloads Property FilterPanelClearButton As Button

    Public Overloads Property FilterPanelFilterButton As Button

    Public Overloads Property FilterPanelExpandedFilterLabel As Label

    Public Overloads Property FilterPanelCollapsedFilterLabel As Label

    Public Overloads Property FilterPanelCollapseButton As Button

    Public Overloads Property FilterPanelExpandButton As Button

    Public Overloads Property Filter_ValidationLabel As Label

    ''' <summary>
    ''' Nullable, with an initializer that runs before the constructor body. Nothing in the
    ''' constructor changes it.
    ''' </summary>
    Public Overloads Property AppScreenID As Integer? = 4638

    Public Overloads Property Tabs As TabStrip

    Public Overloads Property GridTab As Tab

    Public Overloads Property GridSaveButton As Button

    Public Overloads Property GridCancelButton As Button

    Public Overloads Property IsActiveFilterCheckBox As CheckBox

    Public Overloads Property IsActiveFilterCheckBox_Label As Label

    ''' <summary>
    ''' Assigned only after every Grid_Columns property is set.
    ''' </summary>
    Public Overloads Property Grid As Grid

End Class
End Namespace
