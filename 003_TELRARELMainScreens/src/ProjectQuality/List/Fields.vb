' Builds the controls for a QA to-do list screen: the header labels, the filter-panel labels and
' buttons, one tab, a required assessor filter combo box, and a grid. The constructor creates
' everything in a fixed order and fills the shared Grid_Columns properties before the Grid is
' constructed. The Grid then receives the Grid_Columns type, and its data columns take their names
' from ProjectQuality_ToDoList field constants. The tab strip is built last from the single tab,
' and the stored configuration is passed to it for key handling.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition


Namespace ProjectQuality.List
Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields

#Region " Screen Fields "

  ''' <summary>
  ''' Set once in the constructor; its only use here is the UseCustomKeyHandlers call at the end of
  ''' the constructor.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region " Header Fields "

  ''' <summary>
  ''' These three header labels are reachable both directly and through the IFields interface they
  ''' implement.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

  Public Property HeaderPanelSubTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

  Public Property HeaderPanelUserInfoLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

  Public Property FilterPanelClearButton As Buttons.Button

  Public Property FilterPanelFilterButton As Buttons.Button

  Public Property FilterPanelExpandedFilterLabel As Labels.Label

  Public Property FilterPanelCollapsedFilterLabel As Labels.Label

  Public Property FilterPanelCollapseButton As Buttons.Button

  Public Property FilterPanelExpandButton As Buttons.Button

  Public Property Filter_ValidationLabel As Labels.Label

#End Region

  ''' <summary>
  ''' Nullable and settable, but every instance starts with this same fixed screen identifier until
  ''' a caller replaces it.
  ''' </summary>
  Public Property AppScreenID As Integer? = 5040

  Public Property Tabs As TabStrip

#Region " Tab Pages "

  Public Property GridTab As Tab

#End Region

#Region " Filters "

  Public Property QualityTeamMemberUIDFilterComboBox As ComboBoxes.ComboBox
  Public Property QualityTeamMemberUIDFilterComboBox_Label As Labels.Label

#End Region

#Region " Grid Fields "

  Public Property Grid As Grids.Grid

  ''' <summary>
  ''' Every member is Shared, so there is one set of columns per application domain rather than per
  ''' instance. Constructing a second Fields reassigns all of them, and any earlier instance then
  ''' sees the new column objects.
  ''' </summary>
  Friend Structure Grid_Columns

    ''' <summary>
    ''' The six COLUMN_ bookkeeping columns are named with literal strings rather than DAL field
    ''' constants, and each is created with PermissionType.Invisible.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As GridColumn

    Public Shared Property COLUMN_HASCHANGED As GridColumn

    Public Shared Property COLUMN_ISDELETED As GridColumn

    Public Shared Property COLUMN_ERRORFLAG As GridColumn

    Public Shared Property COLUMN_ERRORBUTTON As GridColumn

    Public Shared Property COLUMN_ERRORTEXT As GridColumn

    ''' <summary>
    ''' The data columns, from IsNotRequired to QualityUserText, take their names from
    ''' ProjectQuality_ToDoList.Fields. Renaming a field in that class therefore renames the column
    ''' key here.
    ''' </summary>
    Public Shared Property IsNotRequired As GridColumn
    Public Shared Property IsToDo As GridColumn
    Public Shared Property ProjectID As GridColumn
    Public Shared Property ProjectQualityID As GridColumn
    Public Shared Property QualityTeamMemberUID As GridColumn
    Public Shared Property TrafficLightID As GridColumn
    Public Shared Property ProjectFullName As GridColumn
    ''' <summary>
    ''' Named after a number rather than a field, and built as a Separator column between groups of
    ''' data columns.
    ''' </summary>
    Public Shared Property PostSeparator118732 As GridColumn
    Public Shared Property TeamRoleName As GridColumn
    Public Shared Property TeamMemberUserDisplayName As GridColumn
    Public Shared Property JobTitleGroupName As GridColumn
    Public Shared Property ParentUserGroupName As GridColumn
    Public Shared Property PostSeparator118913 As GridColumn
    Public Shared Property QualityTeamRoleName As GridColumn
    Public Shared Property QualityUserText As GridColumn

    ''' <summary>
    ''' Holds the three menu items created in the constructor, in the order they are listed there.
    ''' </summary>
    Public Shared Property GridDropdownButton As GridColumn

  End Structure

#End Region

#End Region

#Region " Constructor "

  ''' <summary>
  ''' Only assignments happen here: no data is loaded and no control is parented. The caller
  ''' receives a fully populated set of controls.
  ''' </summary>
  Public Sub New(configuration As Configuration)

    _cfg = configuration

#Region " Header Fields "

    HeaderPanelTitleLabel = New Labels.Label With {
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .Caption = "QA To Do"
    }

    HeaderPanelSubTitleLabel = New Labels.Label With {
      .Font = StyleHelper.GetFont(12, False, False),
      .ForeColor = Color.Yellow
    }

    ' The caption is read from WFSV.CurrentUser once, at construction, in the form "DisplayName -
    ' UserRole". A later change of user is not reflected unless the caption is reset.
    HeaderPanelUserInfoLabel = New Labels.Label With {
      .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
      .AutoSize = False,
      .Font = StyleHelper.GetFont(8.25, False, False),
      .ForeColor = Color.White,
      .TextAlignment = ContentAlignment.TopRight
    }

    FilterPanelExpandedFilterLabel = New Labels.Label With {
      .Caption = "Filters",
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White
    }

    ' Same caption and font as the expanded label. The only difference is vertical text
    ' orientation.
    FilterPanelCollapsedFilterLabel = New Labels.Label With {
      .Caption = "Filters",
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .TextOrientation = Orientation.Vertical
    }

    FilterPanelCollapseButton = New Buttons.Button With {
      .Caption = "<<",
      .Height = 29
    }

    FilterPanelExpandButton = New Buttons.Button With {
      .Caption = ">>",
      .Height = 29
    }

    FilterPanelFilterButton = New Buttons.Button With {
      .Caption = "&Filter",
      .Height = 29
    }

    FilterPanelClearButton = New Buttons.Button With {
      .Caption = "C&lear",
      .Height = 29
    }

    ' Starts with an empty caption, so nothing shows until other code writes a message into it.
    Filter_ValidationLabel = New Labels.Label With {
      .Caption = "",
      .Font = StyleHelper.GetFont(8, True),
      .ForeColor = Color.FromArgb(255, 247, 91)
    }

#End Region

    ' Only these three labels and the filter controls get an explicit ReadWrite design permission.
    ' The buttons keep whatever default the library gives them.
    FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
    FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
    Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

#Region " Tab Pages "

    GridTab = New Tab() With {
      .Name = "Grid",
      .Caption = "QA To Do"
    }

    ' "QA To Do" is the same string passed as the last argument to the Grid and to each visible
    ' data column, so all of them share one name.
    GridTab.ControlPermissions.SecurityGroup = "QA To Do"

#End Region

#Region " Tab Grid "

#Region " Filters "

    ' IsRequired and IsFilter are both set. The asterisk in the label caption mirrors the required
    ' flag.
    QualityTeamMemberUIDFilterComboBox = New ComboBoxes.ComboBox With {
      .Name = "QualityTeamMemberUIDFilterComboBox",
      .IsRequired = True,
      .IsFilter = True,
      .Height = 23
      }

    QualityTeamMemberUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

    QualityTeamMemberUIDFilterComboBox_Label = New Labels.Label With {
      .IsFilterLabel = True,
      .ForeColor = Color.White,
      .Caption = "Assessor: *"
    }

    QualityTeamMemberUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

#End Region

#Region " Grid "

    ' Add new Grid view columns to screens here

    Grid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible)
    Grid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible)
    Grid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible)
    Grid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible)
    ' The only bookkeeping column with an explicit width (21) and a pinned position (left). It is
    ' still created invisible.
    Grid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBoxColumn, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Invisible)
    Grid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBoxColumn, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Invisible)

    ' The check box and integer ID columns use the short constructor, so caption, width, pinning
    ' and permission all take the library defaults.
    Grid_Columns.IsNotRequired = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.ISNOTREQUIRED, ColumnType.CheckBoxColumn)
    Grid_Columns.IsToDo = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.ISTODO, ColumnType.CheckBoxColumn)
    Grid_Columns.ProjectID = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.PROJECTID, ColumnType.IntegerColumn)
    Grid_Columns.ProjectQualityID = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.PROJECTQUALITYID, ColumnType.IntegerColumn)
    Grid_Columns.QualityTeamMemberUID = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.QUALITYTEAMMEMBERUID, ColumnType.IntegerColumn)
    Grid_Columns.TrafficLightID = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.TRAFFICLIGHTID, ColumnType.IntegerColumn)
    ' Visible columns are ReadOnly with a caption. The eleventh argument differs per column: 220,
    ' 25, 152, 35, 35, 25 and 164 for ProjectFullName through QualityUserText.
    Grid_Columns.ProjectFullName = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.PROJECTFULLNAME, ColumnType.TextBoxColumn, "Project", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,, 220,,, "QA To Do")
    ' Separators get a width of 5 and are ReadOnly. There is one after ProjectFullName and one
    ' after ParentUserGroupName.
    Grid_Columns.PostSeparator118732 = New Grids.GridColumn("PostSeparator118732", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly)
    Grid_Columns.TeamRoleName = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.TEAMROLENAME, ColumnType.TextBoxColumn, "Team Role", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,, 25,,, "QA To Do")
    Grid_Columns.TeamMemberUserDisplayName = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.TEAMMEMBERUSERDISPLAYNAME, ColumnType.TextBoxColumn, "Team Member", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,, 152,,, "QA To Do")
    ' Chr(13) & Chr(10) is a carriage return and line feed, so the header caption is the two lines
    ' "Job Title" and "Peer Group".
    Grid_Columns.JobTitleGroupName = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.JOBTITLEGROUPNAME, ColumnType.TextBoxColumn, "Job Title" & Chr(13) & Chr(10) & "Peer Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,, 35,,, "QA To Do")
    Grid_Columns.ParentUserGroupName = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.PARENTUSERGROUPNAME, ColumnType.TextBoxColumn, "Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,, 35,,, "QA To Do")
    Grid_Columns.PostSeparator118913 = New Grids.GridColumn("PostSeparator118913", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly)
    Grid_Columns.QualityTeamRoleName = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.QUALITYTEAMROLENAME, ColumnType.TextBoxColumn, "Assessment Role", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,, 25,,, "QA To Do")
    Grid_Columns.QualityUserText = New Grids.GridColumn(Common.DAL.Silos.ProjectQuality_ToDoList.Fields.QUALITYUSERTEXT, ColumnType.TextBoxColumn, "Assessor", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly,,,,, 164,,, "QA To Do")

    ' Despite the variable name, this item's key is GRID_EDITPROJECTBUTTON, its caption is
    ' "Project Details >>" and its group string is "Projects".
    Dim IsNotRequiredButtonMenuItem As DropDownButtonMenuItem = New DropDownButtonMenuItem("GRID_EDITPROJECTBUTTON", "Project Details >>", Nothing, "GridDropdownButton", "Projects", True)
    ' This item and the next are passed Grid_Columns.IsToDo and Grid_Columns.IsNotRequired. Those
    ' columns must therefore be assigned above this point, or Nothing would be passed.
    Dim NotRequiredButtonMenuItem As DropDownButtonMenuItem = New DropDownButtonMenuItem("GRID_PROJECTQUALITY_NOTREQUIREDBUTTON", "Not Required",, "GridDropdownButton", "QA Not Required",, True,,, Grid_Columns.IsToDo)
    Dim UndoNotRequiredButtonMenuItem As DropDownButtonMenuItem = New DropDownButtonMenuItem("GRID_UNDOPROJECTQUALITY_NOTREQUIREDBUTTON", "Undo Not Required",, "GridDropdownButton", "QA Not Required",, True,,, Grid_Columns.IsNotRequired)
    ' The drop-down column is pinned right at width 100 and is the only ReadWrite data-area
    ' column. It uses "Universal Full Access" in place of the "QA To Do" string, and its menu
    ' items appear in list order.
    Grid_Columns.GridDropdownButton = New Grids.GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.ReadWrite,,,,,,,, "Universal Full Access",,,,,,,, New List(Of DropDownButtonMenuItem) From {IsNotRequiredButtonMenuItem, NotRequiredButtonMenuItem, UndoNotRequiredButtonMenuItem})

#End Region

#End Region

    ' Add new Grids to screens here (make sure to change the variable names and script name (first parameter - "Grid") if required for your specific screen)
    Grid = New Grids.Grid("Grid", GetType(Fields.Grid_Columns), Common.DAL.Silos.ProjectQuality_ToDoList.Fields.PROJECTQUALITYID, PermissionType.ReadWrite, False, False, True, False, False, False, "QA To Do")

    ' Built after the Grid, from the single GridTab. The second argument "Grid" matches that tab's
    ' Name.
    Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
    ' The only place the stored configuration is consumed. The tab strip must exist before this
    ' call.
    Tabs.UseCustomKeyHandlers(_cfg)

  End Sub

#End Region

  End Class
End Namespace
