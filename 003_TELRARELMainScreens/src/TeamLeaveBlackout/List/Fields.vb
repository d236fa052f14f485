' Builds the controls for a list screen of team leave blackout date ranges: header labels, a
' filter panel with collapse and expand buttons, a leave-year combo box, an add button, and a grid
' on a single tab. All the work happens in the constructor, in a fixed order. It creates the
' labels and buttons, sets their permissions, writes the grid columns into the shared Grid_Columns
' properties, builds the Grid over that column type, and finally builds the tab strip, which
' receives the stored configuration for its key handling. Adding and editing are tied to the "User
' Data Admin" security group throughout.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace TeamLeaveBlackout.List

    ''' <summary>
    ''' Only the three header labels carry Implements clauses, so they are the only members bound to
    ''' IFields; the other properties are plain public members of this class.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Used once, by the Tabs.UseCustomKeyHandlers call that ends the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label() With {
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White,
                    .Caption = "Blackout Dates"
                }

            HeaderPanelSubTitleLabel = New Label() With {
                    .Font = StyleHelper.GetFont(12, False, False),
                    .ForeColor = Color.Yellow
                }

            ' The caption is built once, from the current user's display name and role joined by "
            ' - ", so later changes to the user do not refresh it. AutoSize is off, and the text
            ' is aligned to the top right of the label's own bounds.
            HeaderPanelUserInfoLabel = New Label With {
                    .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                    .AutoSize = False,
                    .Font = StyleHelper.GetFont(8.25, False, False),
                    .ForeColor = Color.White,
                    .TextAlignment = ContentAlignment.TopRight
                }

            FilterPanelExpandedFilterLabel = New Label() With {
                    .Caption = "Filters",
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White
                }

            FilterPanelCollapsedFilterLabel = New Label() With {
                    .Caption = "Filters",
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White,
                    .TextOrientation = Orientation.Vertical
                }

            FilterPanelCollapseButton = New Button With {
                    .Caption = "<<",
                    .Height = 29
                }

            FilterPanelExpandButton = New Button With {
                    .Caption = ">>",
                    .Height = 29
                }

            FilterPanelFilterButton = New Button With {
                    .Caption = "&Filter",
                    .Height = 29
                }

            FilterPanelClearButton = New Button With {
                    .Caption = "C&lear",
                    .Height = 29
                }

            ' Starts with an empty caption and a small bold font in a custom colour, ready for
            ' validation text.
            Filter_ValidationLabel = New Label() With {
                    .Caption = "",
                    .Font = StyleHelper.GetFont(8, True, False),
                    .ForeColor = Color.FromArgb(255, 247, 91)
                }

            ' These labels get a Deny design permission, as do the leave-year combo box and its
            ' label further down; the header labels and the panel buttons keep their defaults.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Deny
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Deny

            GridTab = New Tab With {
                    .Name = "Grid",
                    .Caption = "Blackout Dates"
                }
            ' The same "User Data Admin" group also gates the add button and the grid's edit
            ' rights.
            GridTab.ControlPermissions.SecurityGroup = "User Data Admin"

            ' Among the controls built here, only this button sets IsDataAction.
            AddTeamLeaveBlackoutButton = New Button With {
                    .Caption = "&Add Blackout Dates",
                    .Name = "AddTeamLeaveBlackout",
                    .Height = 29,
                    .IsDataAction = True
                }

            AddTeamLeaveBlackoutButton.ControlPermissions.SecurityGroup = "User Data Admin"

            ' IsFilter on the combo box and IsFilterLabel on its label mark the pair as the
            ' panel's filter input. The combo box is given no items here.
            FilterLeaveYearFilterComboBox = New ComboBox With {
                    .Name = "FilterLeaveYearFilterComboBox",
                    .IsFilter = True,
                    .Height = 23
                }

            FilterLeaveYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Deny

            FilterLeaveYearFilterComboBox_Label = New Label With {
                    .IsFilterLabel = True,
                    .ForeColor = Color.White,
                    .Caption = "Leave Year:"
                }
            FilterLeaveYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            ' Grid_Columns holds its columns in shared properties, so every new Fields instance
            ' replaces the columns seen through the type, and the last constructor run wins. The
            ' six status columns are hidden text columns with no caption. Only the error-button
            ' column is pinned, to the left, with a width of 21.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.bt_Text, isPinned:=PinnedColumnPosition.None, permissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.bt_Text, isPinned:=PinnedColumnPosition.None, permissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.bt_Text, isPinned:=PinnedColumnPosition.None, permissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.bt_Text, isPinned:=PinnedColumnPosition.None, permissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.bt_Text, isPinned:=PinnedColumnPosition.Left, width:=21, permissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.bt_Text, isPinned:=PinnedColumnPosition.None, permissionType:=PermissionType.Hidden)


            ' The leave-year and record ID columns are hidden numeric columns. The record ID field
            ' name is also the third argument to the Grid constructor below.
            Grid_Columns.FilterLeaveYear = New GridColumn(Silos.TeamLeaveBlackout.Fields.FILTERLEAVEYEAR, ColumnType.bt_Numeric, isPinned:=PinnedColumnPosition.None, permissionType:=PermissionType.Hidden)
            Grid_Columns.TeamLeaveBlackoutID = New GridColumn(Silos.TeamLeaveBlackout.Fields.TEAMLEAVEBLACKOUTID, ColumnType.bt_Numeric, isPinned:=PinnedColumnPosition.None, permissionType:=PermissionType.Hidden)
            ' Both date columns are text columns formatted as a two-digit day, an abbreviated
            ' month name and a four-digit year. Each is 90 wide with a centred header, and is
            ' editable through the "User Data Admin" group.
            Grid_Columns.FromDate = New GridColumn(Silos.TeamLeaveBlackout.Fields.FROMDATE, ColumnType.bt_Text, "From Date", width:=90, isPinned:=PinnedColumnPosition.None, permissionType:=PermissionType.Editable, editPermissionGroup:="User Data Admin", format:="dd MMM yyyy", displayFormat:="dd MMM yyyy", horizontalHeaderAlignment:=ContentAlignment.MiddleCenter)
            Grid_Columns.ToDate = New GridColumn(Silos.TeamLeaveBlackout.Fields.TODATE, ColumnType.bt_Text, "To Date", width:=90, isPinned:=PinnedColumnPosition.None, permissionType:=PermissionType.Editable, editPermissionGroup:="User Data Admin", format:="dd MMM yyyy", displayFormat:="dd MMM yyyy", horizontalHeaderAlignment:=ContentAlignment.MiddleCenter)

            ' The edit column is a button pinned to the right with a ">>" caption, 29 wide to
            ' match the buttons' height, with a Deny permission and "User Data Admin" as its edit
            ' group.
            Grid_Columns.EditTeamLeaveBlackoutButton = New GridColumn("GRID_EDITTEAMLEAVEBLACKOUTBUTTON", ColumnType.bt_Button, ">>", width:=29, isPinned:=PinnedColumnPosition.Right, permissionType:=PermissionType.Deny, isButton:=True, editPermissionGroup:="User Data Admin")

            ' The Grid receives the Grid_Columns type rather than column instances, and it is
            ' created only after every shared column property above has been assigned. The grid as
            ' a whole defaults to Deny, with editing tied to "User Data Admin".
            Grid = New Grid("Grid", GetType(Grid_Columns), Silos.TeamLeaveBlackout.Fields.TEAMLEAVEBLACKOUTID, PermissionType.Deny, editPermissionGroup:="User Data Admin")

            ' The strip holds GridTab alone, and the "Grid" string matches that tab's Name.
            Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")

            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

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
        ''' A nullable screen identifier with a fixed default. Unlike the control properties, the
        ''' constructor does not set it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4702

        Public Property Tabs As TabStrip
        ' ReSharper disable once UnusedAutoPropertyAccessor.Global
        Public Property GridTab As Tab

        'Control Names
        Public Property AddTeamLeaveBlackoutButton As Button
        Public Property FilterLeaveYearFilterComboBox As ComboBox
        Public Property FilterLeaveYearFilterComboBox_Label As Label


        '--- GRID --- 
        Friend Structure Grid_Columns

            ''' <summary>
            ''' All the members are shared, so the structure is never instantiated. The constructor
            ''' fills these properties, and the Grid is handed the type itself.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' The data columns follow the status columns. FilterLeaveYear and TeamLeaveBlackoutID
            ''' are hidden, and the two date columns are the only editable ones.
            ''' </summary>
            Public Shared Property FilterLeaveYear As GridColumn
            Public Shared Property TeamLeaveBlackoutID As GridColumn
            Public Shared Property FromDate As GridColumn
            Public Shared Property ToDate As GridColumn
            Public Shared Property EditTeamLeaveBlackoutButton As GridColumn
        End Structure

        Public Property Grid As Grid
    End Class

End Namespace
