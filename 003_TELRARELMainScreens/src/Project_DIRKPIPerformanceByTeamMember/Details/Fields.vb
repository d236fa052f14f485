' Creates and configures, inside one constructor, the controls for a days-in-role KPI report
' screen. These are header labels, a filter panel with date, combo and check-box filters, two
' export buttons, two tabs and two grids. Each grid's columns are stored in Shared properties of a
' Friend structure, and the Grid constructor is then given that structure's Type, so the columns
' are always assigned before their grid is built. Column data names come from the Fields constants
' of the summary and breakdown list types, which ties each grid to one of those lists. Fields
' wires no events and attaches no data. The Configuration it receives is kept only to set up key
' handling on the tab strip, which is built last, once both tabs exist.
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DTO
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common.Dialogues
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports CS = RalnoRo.WinForms
Imports TELRAREL.Common.WebApi
Imports i = RalnoRo.WinForms.Settings.WebSystemVariables
Imports d = TELRAREL.Common.Dialogues

Namespace Project_DIRKPIPerformanceByTeamMember.Details
''' <summary>
''' Exposes the screen's controls as public properties that other code reads for layout and
''' behaviour. Only the three header labels are bound to IFields members, so everything else is
''' reached through the concrete Fields type. Every property is assigned once, in the constructor,
''' except that AppScreenID gets its value from an initializer. Nothing in this class reads those
''' properties back, apart from the tab strip setup at the end of the constructor.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Assigned in the constructor and read only by its last statement, which hands it to
    ''' Tabs.UseCustomKeyHandlers. ReadOnly lets it be set only during construction, so a Fields
    ''' instance keeps the Configuration it was created with for its whole life.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' The three members IFields requires, created first in the constructor. The title and
    ''' user-info labels are white and the subtitle is yellow. The subtitle gets no caption here, so
    ''' it stays blank until other code assigns one.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label  Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label  Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label  Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Clear and Filter get mnemonic captions (C&amp;lear, &amp;Filter) and the same height of 29
    ''' as every other button created here. No Click handlers are attached in this class, so what
    ''' they do is decided by the code that uses these properties.
    ''' </summary>
    Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Both labels read Filters in the same size-14 white font. The collapsed copy is set to
    ''' vertical text orientation and the expanded copy keeps the default, which gives two label
    ''' variants of one caption.
    ''' </summary>
    Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The &lt;&lt; and &gt;&gt; buttons form a pair for folding and unfolding the filter panel.
    ''' This class creates both with equal height and does not decide which one is visible at any
    ''' time.
    ''' </summary>
    Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Created with an empty caption, so nothing shows until some code assigns text. It is one of
    ''' only three labels here that get a design permission type.
    ''' </summary>
    Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Nullable, and set by an initializer that runs before the constructor body, so a new Fields
    ''' starts with this fixed screen ID rather than Nothing. The setter is public, so readers
    ''' should still allow for Nothing or a different value assigned later.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4782
    ''' <summary>
    ''' Assigned last in the constructor because the TabStrip constructor receives the Tab objects
    ''' themselves. If it were built before the two tab properties were set, it would receive
    ''' Nothing for each tab.
    ''' </summary>
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
    ''' <summary>
    ''' Summary tab and breakdown tab. Both carry the same security group literal as the export
    ''' buttons, and the summary tab's Name is the exact string passed to the TabStrip as
    ''' defaultTab.
    ''' </summary>
    Public Property Project_DIRKPIPerformanceByTeamMemberSummaryTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property Project_DIRKPIPerformanceByTeamMemberTab As RalnoRo.WinForms.Layout.Tabs.Tab
    ''' <summary>
    ''' One export button per grid. The summary button's mnemonic letter is X and the breakdown
    ''' button's is E, so with F for Filter and L for Clear, each button on the screen claims a
    ''' different letter.
    ''' </summary>
    Public Property ExportProject_DIRKPIPerformanceByTeamMemberSummaryButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property ExportProject_DIRKPIPerformanceByTeamMemberButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' The two date pickers bound the project completed-date range. They are the only filters
    ''' marked IsRequired, and their label captions end in an asterisk to match.
    ''' </summary>
    Public Property DateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property DateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property DateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property DateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Every filter control has a _Label partner created right after it. The control gets IsFilter
    ''' and a height of 23, the label gets IsFilterLabel, and both receive View as their design
    ''' permission type.
    ''' </summary>
    Public Property TeamRoleIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property TeamRoleIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TeamMemberUIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property TeamMemberUIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property JobTitleGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property JobTitleGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ParentUserGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ParentUserGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property OfficeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property OfficeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property WorkflowTypeIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property WorkflowTypeIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' HasNoParentProjectFilterCheckBox, captioned Exclude Child Projects?, corresponds to the
    ''' uncaptioned HasNoParentProject column in both grids. IsTeamMemberActiveFilterCheckBox
    ''' corresponds to the IsTeamMemberActive column, which both grids show as Active?.
    ''' </summary>
    Public Property HasNoParentProjectFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Public Property HasNoParentProjectFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property IsTeamMemberActiveFilterCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Public Property IsTeamMemberActiveFilterCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Filters on the report status. Its ID and name columns exist only in the breakdown grid,
    ''' because the summary structure has no RoleKPIReportStatusID column.
    ''' </summary>
    Public Property Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Its columns come from Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields and are held
    ''' in the structure below. The grid lives on the summary tab's side of the screen, next to the
    ''' export button for the same list.
    ''' </summary>
    Public Property Project_DIRKPIPerformanceByTeamMemberSummaryGrid As RalnoRo.WinForms.Controls.Grids.Grid
    ''' <summary>
    ''' Never instantiated: it only holds Shared GridColumn properties, and the Grid constructor
    ''' receives GetType of it. Because the properties are Shared, one set exists per application
    ''' domain, not per Fields instance. Constructing a second Fields therefore replaces every
    ''' column object here, including those that an earlier instance's grid was built from.
    ''' </summary>
    Friend Structure Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns
        ''' <summary>
        ''' The six COLUMN_ columns are keyed by literal names and set up the same way in both
        ''' structures: TextBox type with PermissionType.None. That sets them apart from data
        ''' columns, which use Read, and button columns, which use View.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' ID and flag columns are built from list field names and pass no caption, width or
        ''' permission, so they rely on the GridColumn defaults. Each one matches a filter combo or
        ''' check box by name: JobTitleGroupID, OfficeID, ParentUserGroupID, TeamMemberUID,
        ''' TeamRoleID, WorkflowTypeID and HasNoParentProject.
        ''' </summary>
        Public Shared Property HasNoParentProject As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobTitleGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property OfficeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ParentUserGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TeamMemberUID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TeamRoleID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property WorkflowTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Captioned text and checkbox columns that identify the team member, role, job title, peer
        ''' group and group. All of them sit under the header group Days In Role By Team Member.
        ''' </summary>
        Public Shared Property TeamRoleName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TeamMemberUserDiplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobTitleName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobTitleGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property UserGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsTeamMemberActive As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Each PostSeparatorNNN column is a width-5 Separator with Nothing as its caption, placed
        ''' between the identity, count, percent and peer-group blocks. The property suffix is
        ''' repeated in the literal name passed to its constructor, so renaming one means renaming
        ''' the other.
        ''' </summary>
        Public Shared Property PostSeparator127770 As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' These four count columns are the only ones in the summary grid that ask for a SUM
        ''' summary. Adding counts such as 3 + 5 = 8 still gives a count, while the percentage
        ''' columns further on request no summary type.
        ''' </summary>
        Public Shared Property WithinKPIByLargeMarginCount As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property MetKPICount As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ExceededKPIBySmallMarginCount As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ExceededKPIByLargeMarginCount As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator115022 As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Percent columns use p1. Under .NET formatting, p multiplies by 100 and keeps one
        ''' decimal, so a stored 0.253 shows as 25.3% and a stored 25 would show as 2,500.0%. The
        ''' list therefore has to supply fractions, not whole percentages.
        ''' </summary>
        Public Shared Property WithinKPIByLargeMarginPercent As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property MetKPIPercent As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ExceededKPIBySmallMarginPercent As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ExceededKPIByLargeMarginPercent As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator115024 As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Peer-group percentages repeat the same four bands with the same p1 format and width 90.
        ''' Each caption puts a line break before Peer Group.
        ''' </summary>
        Public Shared Property WithinKPIByLargeMarginPeerGroupPercent As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property MetKPIPeerGroupPercent As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ExceededKPIBySmallMarginPeerGroupPercent As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ExceededKPIByLargeMarginPeerGroupPercent As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Button column pinned to the right with View permission. Its data name is the upper-case,
        ''' grid-qualified literal rather than a list field, which keeps it distinct from the
        ''' breakdown grid's EditProjectButton name.
        ''' </summary>
        Public Shared Property ViewProject_DIRKPIPerformanceByTeamMemberButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure
    ''' <summary>
    ''' Breakdown grid with one project-level row layout. Its columns come from
    ''' Project_DIRKPIPerformanceByTeamMemberList.Fields, and it sorts on ProjectID by default.
    ''' </summary>
    Public Property Project_DIRKPIPerformanceByTeamMemberGrid As RalnoRo.WinForms.Controls.Grids.Grid
    ''' <summary>
    ''' Follows the same Shared-holder pattern as the summary structure. The housekeeping and ID
    ''' columns recur, and project columns, per-row day figures and a report status are added.
    ''' </summary>
    Friend Structure Project_DIRKPIPerformanceByTeamMemberGrid_Columns
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property HasNoParentProject As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobTitleGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property OfficeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ParentUserGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' ProjectID is uncaptioned like the other ID columns, yet the grid constructor names it as
        ''' the default sort column.
        ''' </summary>
        Public Shared Property ProjectID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Matches the RoleKPIReportStatusID filter combo. The visible text for the same status
        ''' comes from RoleKPIReportStatusName near the end of the structure.
        ''' </summary>
        Public Shared Property RoleKPIReportStatusID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TeamMemberUID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TeamRoleID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property WorkflowTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Project description block: full name, complexity, line of service, office, workflow
        ''' type, completed date and the child-project flag.
        ''' </summary>
        Public Shared Property ProjectFullName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProjectComplexityName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property OfficeID_ServiceLineName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property OfficeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property WorkflowTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property CompletedDate As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' HasParentProject is displayed as Child Project?. The uncaptioned HasNoParentProject
        ''' above is the flag that corresponds to the Exclude Child Projects? filter, so the grid
        ''' carries both senses of the same fact.
        ''' </summary>
        Public Shared Property HasParentProject As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator115021 As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TeamRoleName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property TeamMemberUserDiplayName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobTitleName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property JobTitleGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property UserGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsTeamMemberActive As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property PostSeparator127780 As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' TeamRoleDays is the only column in the breakdown grid with a SUM summary. RoleKPIDays,
        ''' beside it, is the per-row target and is not summed.
        ''' </summary>
        Public Shared Property TeamRoleDays As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property RoleKPIDays As RalnoRo.WinForms.Controls.Grids.GridColumn
        Public Shared Property RoleKPIReportStatusName As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Row button pinned to the right. It is the only column in either grid whose header group
        ''' is Projects rather than Days In Role By Team Member.
        ''' </summary>
        Public Shared Property EditProjectButton As RalnoRo.WinForms.Controls.Grids.GridColumn
    End Structure
    ''' <summary>
    ''' Builds everything in a fixed order: header and filter-panel controls, tabs, export buttons,
    ''' filter controls, then each grid's columns followed by that grid, and finally the tab strip
    ''' and its key handlers. The order matters wherever one object is handed to another: columns
    ''' before their grid, tabs before the strip, and the strip before UseCustomKeyHandlers.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        ' Stored first, although the only statement that reads it is the last one in this
        ' constructor.
        _cfg = configuration

        '# Define Critical Controls
        Me.HeaderPanelTitleLabel = New CS.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "DIR By Team Member"}
        ' No caption is set, so the yellow subtitle is empty until other code fills it.
        Me.HeaderPanelSubTitleLabel = New CS.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' The caption is concatenated once, here: a DisplayName of Name and a UserRole of Role
        ' give Name - Role. It is not refreshed if the current user changes later.
        ' WFSV.CurrentUser must already be set when Fields is constructed, or reading DisplayName
        ' throws a NullReferenceException.
        Me.HeaderPanelUserInfoLabel = New CS.Controls.Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
        ' Two copies of the Filters caption in the same font and colour. Only the collapsed copy
        ' sets TextOrientation, to Vertical.
        Me.FilterPanelExpandedFilterLabel = New CS.Controls.Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
        Me.FilterPanelCollapsedFilterLabel = New CS.Controls.Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' Collapse and expand buttons share the height of 29 used by every button in this
        ' constructor, which keeps them level with the Filter and Clear buttons.
        Me.FilterPanelCollapseButton = New CS.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
        Me.FilterPanelExpandButton = New CS.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
        ' The & before a letter marks it as the caption's mnemonic, as in WinForms captions,
        ' giving F for Filter and L for Clear.
        Me.FilterPanelFilterButton = New CS.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
        Me.FilterPanelClearButton = New CS.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
        ' Color.FromArgb with three arguments takes red, green and blue and makes the colour fully
        ' opaque, so this is a solid light yellow. The bold size-8 font sets validation text apart
        ' from the white size-14 panel labels.
        Me.Filter_ValidationLabel = New CS.Controls.Labels.Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}
        ' Only these three labels receive a design permission type in this block. The header
        ' labels and the four filter-panel buttons keep whatever the controls default to.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.View
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.View
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.View

        '# Define Tabs
        Me.Project_DIRKPIPerformanceByTeamMemberSummaryTab = New CS.Layout.Tabs.Tab With {
          .Name = "Project_DIRKPIPerformanceByTeamMemberSummary", .Caption = "DIR By Team Member Summary"
         }
        ' The security group literal appears on both tabs and both export buttons, and the same
        ' text is passed as defaultscreen to both grids. Changing it in one place leaves the
        ' others on the old text.
        Me.Project_DIRKPIPerformanceByTeamMemberSummaryTab.ControlPermissions.SecurityGroup = "Days In Role By Team Member"

        ' The breakdown tab's Name is not referenced again in this class. Only the summary tab's
        ' Name appears a second time, as the TabStrip's defaultTab.
        Me.Project_DIRKPIPerformanceByTeamMemberTab = New CS.Layout.Tabs.Tab With {
          .Name = "Project_DIRKPIPerformanceByTeamMember", .Caption = "DIR By Team Member Breakdown"
         }
        ' Same security group literal as the summary tab, so one group setting covers both tabs.
        Me.Project_DIRKPIPerformanceByTeamMemberTab.ControlPermissions.SecurityGroup = "Days In Role By Team Member"

        '# Define Screen Buttons
        Me.ExportProject_DIRKPIPerformanceByTeamMemberSummaryButton = New CS.Controls.Buttons.Button With {
          .Caption = "E&xport DIR By Team Member to Excel",
          .Name = "ExportProject_DIRKPIPerformanceByTeamMemberSummary",
          .Height = 29,
          .IsDataAction = False
         }
        ' Both export buttons set IsDataAction to False and use the same security group as the
        ' tabs.
        Me.ExportProject_DIRKPIPerformanceByTeamMemberSummaryButton.ControlPermissions.SecurityGroup = "Days In Role By Team Member"
        ' Uses E as its mnemonic, avoiding X, which the summary export button already claims.
        Me.ExportProject_DIRKPIPerformanceByTeamMemberButton = New CS.Controls.Buttons.Button With {
          .Caption = "&Export DIR By Team Member Breakdown to Excel",
          .Name = "ExportProject_DIRKPIPerformanceByTeamMember",
          .Height = 29,
          .IsDataAction = False
         }
        ' Same security group as the summary export button, so both exports share one permission
        ' setting.
        Me.ExportProject_DIRKPIPerformanceByTeamMemberButton.ControlPermissions.SecurityGroup = "Days In Role By Team Member"

        '# Define Filter Controls 
        Me.DateFromFilterDatePicker = New CS.Controls.DateTimePickers.DatePicker With {
          .Name = "DateFromFilterDatePicker", .IsRequired = True, .MinValue = CType("01/01/1900", Date), .MaxValue = CType("01/01/2050", Date), .IsFilter = True, .Height = 23, .FormatString = "dd MMM yyyy"
         }
        ' The day and month parts of both bounds are 01, so CType parses the strings to the same
        ' value whether the current culture reads day first or month first. The range therefore
        ' does not depend on locale. Format dd MMM yyyy shows a two-digit day, an abbreviated
        ' month name and a four-digit year.
        Me.DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.View

        ' The trailing asterisk mirrors IsRequired on the picker it labels.
        Me.DateFromFilterDatePicker_Label = New CS.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Project Completed Date From: *"}
        Me.DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.View
        ' Same required flag, range, height and display format as the From picker, so both ends of
        ' the range are entered and shown the same way.
        Me.DateToFilterDatePicker = New CS.Controls.DateTimePickers.DatePicker With {
          .Name = "DateToFilterDatePicker", .IsRequired = True, .MinValue = CType("01/01/1900", Date), .MaxValue = CType("01/01/2050", Date), .IsFilter = True, .Height = 23, .FormatString = "dd MMM yyyy"
         }
        ' View design permission, like every other filter control created here.
        Me.DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.View

        ' Caption asterisk again marks the required picker.
        Me.DateToFilterDatePicker_Label = New CS.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Project Completed Date To: *"}
        Me.DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.View
        ' Created with only a name, IsFilter and a height. No items or data source are assigned in
        ' this class, so the list is empty until other code fills it.
        Me.TeamRoleIDFilterComboBox = New CS.Controls.ComboBoxes.ComboBox With {
          .Name = "TeamRoleIDFilterComboBox", .IsFilter = True, .Height = 23
         }
        ' Each filter combo gets View as its design permission type, set right after it is
        ' created.
        Me.TeamRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View

        ' White IsFilterLabel label, the same style as the other filter labels apart from the
        ' status filter's label.
        Me.TeamRoleIDFilterComboBox_Label = New CS.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Team Role:"}
        Me.TeamRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View
        ' The name matches the TeamMemberUID column in both grids. As with every combo here, it
        ' starts with no items.
        Me.TeamMemberUIDFilterComboBox = New CS.Controls.ComboBoxes.ComboBox With {
          .Name = "TeamMemberUIDFilterComboBox", .IsFilter = True, .Height = 23
         }
        Me.TeamMemberUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View

        Me.TeamMemberUIDFilterComboBox_Label = New CS.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Team Member:"}
        Me.TeamMemberUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View
        ' Corresponds to the JobTitleGroupID column. Its label calls it Job Title Peer Group, the
        ' same term used in the summary grid's peer-group percentage captions.
        Me.JobTitleGroupIDFilterComboBox = New CS.Controls.ComboBoxes.ComboBox With {
          .Name = "JobTitleGroupIDFilterComboBox", .IsFilter = True, .Height = 23
         }
        Me.JobTitleGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View

        Me.JobTitleGroupIDFilterComboBox_Label = New CS.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Job Title Peer Group:"}
        Me.JobTitleGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View
        ' Corresponds to the ParentUserGroupID column in both grids, while the grids display the
        ' group as UserGroupName.
        Me.ParentUserGroupIDFilterComboBox = New CS.Controls.ComboBoxes.ComboBox With {
          .Name = "ParentUserGroupIDFilterComboBox", .IsFilter = True, .Height = 23
         }
        Me.ParentUserGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View

        Me.ParentUserGroupIDFilterComboBox_Label = New CS.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Group:"}
        Me.ParentUserGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View
        ' Corresponds to the OfficeID column. The breakdown grid also shows OfficeName and
        ' OfficeID_ServiceLineName for the same row.
        Me.OfficeIDFilterComboBox = New CS.Controls.ComboBoxes.ComboBox With {
          .Name = "OfficeIDFilterComboBox", .IsFilter = True, .Height = 23
         }
        Me.OfficeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View

        Me.OfficeIDFilterComboBox_Label = New CS.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Office:"}
        Me.OfficeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View
        ' Corresponds to the WorkflowTypeID column. Only the breakdown grid shows the
        ' WorkflowTypeName text.
        Me.WorkflowTypeIDFilterComboBox = New CS.Controls.ComboBoxes.ComboBox With {
          .Name = "WorkflowTypeIDFilterComboBox", .IsFilter = True, .Height = 23
         }
        Me.WorkflowTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View

        Me.WorkflowTypeIDFilterComboBox_Label = New CS.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Workflow Type:"}
        Me.WorkflowTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View
        ' No checked state is set, so the box starts at the CheckBox control's own default.
        Me.HasNoParentProjectFilterCheckBox = New CS.Controls.CheckBoxes.CheckBox With {
          .Name = "HasNoParentProjectFilterCheckBox", .IsFilter = True, .Height = 23
         }
        Me.HasNoParentProjectFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.View

        ' The label phrases the flag as an exclusion, so checking it corresponds to
        ' HasNoParentProject rather than the breakdown grid's HasParentProject column.
        Me.HasNoParentProjectFilterCheckBox_Label = New CS.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Exclude Child Projects?:"}
        Me.HasNoParentProjectFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View
        ' No checked state is set, so the filter starts at the control's default. It relates to
        ' the IsTeamMemberActive column in both grids.
        Me.IsTeamMemberActiveFilterCheckBox = New CS.Controls.CheckBoxes.CheckBox With {
          .Name = "IsTeamMemberActiveFilterCheckBox", .IsFilter = True, .Height = 23
         }
        Me.IsTeamMemberActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.View

        Me.IsTeamMemberActiveFilterCheckBox_Label = New CS.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Active Only?:"}
        Me.IsTeamMemberActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View
        ' The property name is repeated verbatim as the Name string, so renaming one without the
        ' other leaves them out of step.
        Me.Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox = New CS.Controls.ComboBoxes.ComboBox With {
          .Name = "Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox", .IsFilter = True, .Height = 23
         }
        Me.Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View

        ' Unlike the other filter labels in this constructor, no ForeColor is passed here.
        Me.Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox_Label = New CS.Controls.Labels.Label With {.IsFilterLabel = True, .Caption = "Days In Role Performance:"}
        Me.Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View


        '# Project_DIRKPIPerformanceByTeamMember Summary Grid Columns
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ISVALID = New CS.Controls.Grids.GridColumn("COLUMN_ISVALID", CS.Controls.Grids.ColumnType.TextBox, defaultControlType:=PermissionType.None)
        ' Housekeeping columns use literal names that are identical in both grids. Each grid has
        ' its own structure, so the repeated names do not share column objects.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_HASCHANGED = New CS.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CS.Controls.Grids.ColumnType.TextBox, defaultControlType:=PermissionType.None)
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ISDELETED = New CS.Controls.Grids.GridColumn("COLUMN_ISDELETED", CS.Controls.Grids.ColumnType.TextBox, defaultControlType:=PermissionType.None)
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORFLAG = New CS.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CS.Controls.Grids.ColumnType.TextBox, defaultControlType:=PermissionType.None)
        ' The only housekeeping column with a width, 21, and a left pin, so it stays in view while
        ' the rest of the grid scrolls.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORBUTTON = New CS.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CS.Controls.Grids.ColumnType.TextBox, defaultControlType:=PermissionType.None, width:=21, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Left)
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.COLUMN_ERRORTEXT = New CS.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CS.Controls.Grids.ColumnType.TextBox, defaultControlType:=PermissionType.None)
        ' From here on, data names come from
        ' Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields. A renamed list field changes
        ' the column's data name without any edit to this file.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.HasNoParentProject = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.HASNOPARENTPROJECT, ColumnType.Checkbox, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        ' Numeric ID columns pass only the field name, the type and a None pin, leaving caption,
        ' width and permission to the GridColumn defaults.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.JobTitleGroupID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.JOBTITLEGROUPID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.OfficeID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.OFFICEID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.ParentUserGroupID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.PARENTUSERGROUPID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamMemberUID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.TEAMMEMBERUID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamRoleID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.TEAMROLEID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.WorkflowTypeID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.WORKFLOWTYPEID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        ' Text columns pass a caption, leave the width slot empty, pin None and use Read
        ' permission, then four empty slots and a number (25 here). Explicit widths appear only on
        ' the checkbox, numeric, separator and button columns.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamRoleName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.TEAMROLENAME, ColumnType.TextBox, "Team Role", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 25, headerGroup:="Days In Role By Team Member")
        ' Same argument layout as Team Role, with 152 in the trailing numeric slot; the breakdown
        ' grid's Team Member column uses the same value.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.TeamMemberUserDiplayName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.TEAMMEMBERUSERDIPLAYNAME, ColumnType.TextBox, "Team Member", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 152, headerGroup:="Days In Role By Team Member")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.JobTitleName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.JOBTITLENAME, ColumnType.TextBox, "Job Title", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 35, headerGroup:="Days In Role By Team Member")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.JobTitleGroupName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.JOBTITLEGROUPNAME, ColumnType.TextBox, "Job Title" & vbCrLf & "Peer Group", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 35, headerGroup:="Days In Role By Team Member")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.UserGroupName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.USERGROUPNAME, ColumnType.TextBox, "Group", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 15, headerGroup:="Days In Role By Team Member")
        ' Checkbox column with width 60, centred content and Read permission, matching the Active?
        ' column in the breakdown grid.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.IsTeamMemberActive = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.ISTEAMMEMBERACTIVE, ColumnType.Checkbox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", horizontalContentAlignment:=ContentAlignment.MiddleCenter)
        ' Width-5 separator with no caption that divides the identity columns from the counts.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.PostSeparator127770 = New CS.Controls.Grids.GridColumn("PostSeparator127770", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read)
        ' Counts use n0 for both the cell and the summary, so 1234 shows as 1,234 with the
        ' culture's group separator, and the SUM of rows holding 3 and 5 shows as 8.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.WithinKPIByLargeMarginCount = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.WITHINKPIBYLARGEMARGINCOUNT, ColumnType.NumericControl, "Within KPI" & vbCrLf & "by > 10%", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", summaryType:=Grids.ColumnSummaryType.SUM, format:="n0", horizontalContentAlignment:=ContentAlignment.MiddleRight, summaryFormat:="n0", decimalPlaces:="n0")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.MetKPICount = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.METKPICOUNT, ColumnType.NumericControl, "Within +/-10%" & vbCrLf & "of KPI", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", summaryType:=Grids.ColumnSummaryType.SUM, format:="n0", horizontalContentAlignment:=ContentAlignment.MiddleRight, summaryFormat:="n0", decimalPlaces:="n0")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.ExceededKPIBySmallMarginCount = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.EXCEEDEDKPIBYSMALLMARGINCOUNT, ColumnType.NumericControl, "Exceeded KPI" & vbCrLf & "by > 10%", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", summaryType:=Grids.ColumnSummaryType.SUM, format:="n0", horizontalContentAlignment:=ContentAlignment.MiddleRight, summaryFormat:="n0", decimalPlaces:="n0")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.ExceededKPIByLargeMarginCount = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.EXCEEDEDKPIBYLARGEMARGINCOUNT, ColumnType.NumericControl, "Exceeded KPI" & vbCrLf & "by > 50%", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", summaryType:=Grids.ColumnSummaryType.SUM, format:="n0", horizontalContentAlignment:=ContentAlignment.MiddleRight, summaryFormat:="n0", decimalPlaces:="n0")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.PostSeparator115022 = New CS.Controls.Grids.GridColumn("PostSeparator115022", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read)
        ' Width 90 rather than 60 leaves room for the one-decimal percent text. With p1, 0.4 shows
        ' as 40.0%.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.WithinKPIByLargeMarginPercent = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.WITHINKPIBYLARGEMARGINPERCENT, ColumnType.NumericControl, "Within KPI" & vbCrLf & "by > 10% (%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", format:="p1", horizontalContentAlignment:=ContentAlignment.MiddleRight, decimalPlaces:="p1")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.MetKPIPercent = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.METKPIPERCENT, ColumnType.NumericControl, "Within +/-10%" & vbCrLf & "of KPI (%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", format:="p1", horizontalContentAlignment:=ContentAlignment.MiddleRight, decimalPlaces:="p1")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.ExceededKPIBySmallMarginPercent = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.EXCEEDEDKPIBYSMALLMARGINPERCENT, ColumnType.NumericControl, "Exceeded KPI" & vbCrLf & "by > 10% (%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", format:="p1", horizontalContentAlignment:=ContentAlignment.MiddleRight, decimalPlaces:="p1")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.ExceededKPIByLargeMarginPercent = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.EXCEEDEDKPIBYLARGEMARGINPERCENT, ColumnType.NumericControl, "Exceeded KPI" & vbCrLf & "by > 50% (%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", format:="p1", horizontalContentAlignment:=ContentAlignment.MiddleRight, decimalPlaces:="p1")
        ' Separator between the member's own percentages and the peer-group percentages.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.PostSeparator115024 = New CS.Controls.Grids.GridColumn("PostSeparator115024", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read)
        ' Peer-group columns keep the same four-band order as the count and percent blocks, so
        ' each band sits in the same position in all three blocks.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.WithinKPIByLargeMarginPeerGroupPercent = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.WITHINKPIBYLARGEMARGINPEERGROUPPERCENT, ColumnType.NumericControl, "Within KPI by > 10%" & vbCrLf & "Peer Group (%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", format:="p1", horizontalContentAlignment:=ContentAlignment.MiddleRight, decimalPlaces:="p1")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.MetKPIPeerGroupPercent = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.METKPIPEERGROUPPERCENT, ColumnType.NumericControl, "Within +/-10% of KPI" & vbCrLf & "Peer Group(%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", format:="p1", horizontalContentAlignment:=ContentAlignment.MiddleRight, decimalPlaces:="p1")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.ExceededKPIBySmallMarginPeerGroupPercent = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.EXCEEDEDKPIBYSMALLMARGINPEERGROUPPERCENT, ColumnType.NumericControl, "Exceeded KPI by > 10%" & vbCrLf & "Peer Group (%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", format:="p1", horizontalContentAlignment:=ContentAlignment.MiddleRight, decimalPlaces:="p1")
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.ExceededKPIByLargeMarginPeerGroupPercent = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.EXCEEDEDKPIBYLARGEMARGINPEERGROUPPERCENT, ColumnType.NumericControl, "Exceeded KPI by > 50%" & vbCrLf & "Peer Group (%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", format:="p1", horizontalContentAlignment:=ContentAlignment.MiddleRight, decimalPlaces:="p1")

        ' View permission and a right pin keep this button reachable while the grid scrolls
        ' horizontally. The True argument follows the permission argument, as it does on the
        ' breakdown grid's button.
        Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns.ViewProject_DIRKPIPerformanceByTeamMemberButton = New CS.Controls.Grids.GridColumn("PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBERSUMMARYGRID_VIEWPROJECT_DIRKPIPERFORMANCEBYTEAMMEMBERBUTTON", ColumnType.Button, "DIR By Team Member >>", 154, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.View, True, headerGroup:="Days In Role By Team Member")
        ' The grid receives only GetType of the structure, so it reaches its columns through the
        ' Shared properties. Those are all assigned above, so they already hold column objects
        ' when the grid is created. The default sort is TeamRoleID, an uncaptioned column, and
        ' autoRefresh and summaryFooter are both passed as False.
        Me.Project_DIRKPIPerformanceByTeamMemberSummaryGrid = New CS.Controls.Grids.Grid(
           name:="Project_DIRKPIPerformanceByTeamMemberSummaryGrid", columns:=GetType(Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Columns), defaultSortColumnName:=Project_DIRKPIPerformanceByTeamMemberSummaryList.Fields.TEAMROLEID, defaultGroupingEnabled:=False, autoRefresh:=False, defaultControlType:=PermissionType.View, defaultscreen:="Days In Role By Team Member", summaryFooter:=False)

        '# Project_DIRKPIPerformanceByTeamMember Grid Columns
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ISVALID = New CS.Controls.Grids.GridColumn("COLUMN_ISVALID", CS.Controls.Grids.ColumnType.TextBox, defaultControlType:=PermissionType.None)
        ' Same literal housekeeping names and settings as the summary grid's, stored in this
        ' grid's own structure.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_HASCHANGED = New CS.Controls.Grids.GridColumn("COLUMN_HASCHANGED", CS.Controls.Grids.ColumnType.TextBox, defaultControlType:=PermissionType.None)
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ISDELETED = New CS.Controls.Grids.GridColumn("COLUMN_ISDELETED", CS.Controls.Grids.ColumnType.TextBox, defaultControlType:=PermissionType.None)
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ERRORFLAG = New CS.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", CS.Controls.Grids.ColumnType.TextBox, defaultControlType:=PermissionType.None)
        ' Width 21 and a left pin, as in the summary grid.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON = New CS.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", CS.Controls.Grids.ColumnType.TextBox, defaultControlType:=PermissionType.None, width:=21, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.Left)
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.COLUMN_ERRORTEXT = New CS.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", CS.Controls.Grids.ColumnType.TextBox, defaultControlType:=PermissionType.None)
        ' From here, data names come from Project_DIRKPIPerformanceByTeamMemberList.Fields instead
        ' of the summary list.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.HasNoParentProject = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.HASNOPARENTPROJECT, ColumnType.Checkbox, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.JobTitleGroupID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.JOBTITLEGROUPID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.OfficeID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.OFFICEID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.ParentUserGroupID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.PARENTUSERGROUPID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        ' Uncaptioned, yet it is the default sort column passed to this grid's constructor.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.ProjectID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.PROJECTID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        ' Holds the status ID that the status filter combo matches. Its text partner,
        ' RoleKPIReportStatusName, appears later.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.RoleKPIReportStatusID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.ROLEKPIREPORTSTATUSID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.TeamMemberUID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.TEAMMEMBERUID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.TeamRoleID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.TEAMROLEID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.WorkflowTypeID = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.WORKFLOWTYPEID, ColumnType.NumericControl, pinnedPosition:=Telerik.WinControls.UI.PinnedColumnPosition.None)
        ' Project name column, with 220 in the trailing numeric slot, the largest value in either
        ' grid.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.ProjectFullName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.PROJECTFULLNAME, ColumnType.TextBox, "Project", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 220, headerGroup:="Days In Role By Team Member")
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.ProjectComplexityName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.PROJECTCOMPLEXITYNAME, ColumnType.TextBox, "Complexity", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 15, headerGroup:="Days In Role By Team Member")
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.OfficeID_ServiceLineName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.OFFICEID_SERVICELINENAME, ColumnType.TextBox, "Line of" & vbCrLf & "Service", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 25, headerGroup:="Days In Role By Team Member")
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.OfficeName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.OFFICENAME, ColumnType.TextBox, "Office", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 25, headerGroup:="Days In Role By Team Member")
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.WorkflowTypeName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.WORKFLOWTYPENAME, ColumnType.TextBox, "Workflow" & vbCrLf & "Type", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 15, headerGroup:="Days In Role By Team Member")
        ' A TextBox column with format dd MMM yyyy, the same pattern the date pickers use, so
        ' filter bounds and row dates read the same way.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.CompletedDate = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.COMPLETEDDATE, ColumnType.TextBox, "Completed" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", horizontalContentAlignment:=ContentAlignment.MiddleCenter, format:="dd MMM yyyy", decimalPlaces:="dd MMM yyyy")
        ' Checkbox centred at width 60, captioned as a question like Active?.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.HasParentProject = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.HASPARENTPROJECT, ColumnType.Checkbox, "Child" & vbCrLf & "Project?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", horizontalContentAlignment:=ContentAlignment.MiddleCenter)
        ' Separator between the project block and the team member block.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.PostSeparator115021 = New CS.Controls.Grids.GridColumn("PostSeparator115021", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read)
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.TeamRoleName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.TEAMROLENAME, ColumnType.TextBox, "Team Role", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 25, headerGroup:="Days In Role By Team Member")
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.TeamMemberUserDiplayName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.TEAMMEMBERUSERDIPLAYNAME, ColumnType.TextBox, "Team Member", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 152, headerGroup:="Days In Role By Team Member")
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.JobTitleName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.JOBTITLENAME, ColumnType.TextBox, "Job" & vbCrLf & "Title", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 35, headerGroup:="Days In Role By Team Member")
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.JobTitleGroupName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.JOBTITLEGROUPNAME, ColumnType.TextBox, "Job Title" & vbCrLf & "Peer Group", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 35, headerGroup:="Days In Role By Team Member")
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.UserGroupName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.USERGROUPNAME, ColumnType.TextBox, "Group", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 15, headerGroup:="Days In Role By Team Member")
        ' Same caption, width and alignment as the summary grid's Active? column.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.IsTeamMemberActive = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.ISTEAMMEMBERACTIVE, ColumnType.Checkbox, "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", horizontalContentAlignment:=ContentAlignment.MiddleCenter)
        ' Separator before the day figures.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.PostSeparator127780 = New CS.Controls.Grids.GridColumn("PostSeparator127780", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read)
        ' The custom format groups thousands, keeps at least one integer digit and shows up to
        ' three decimals only when they are present. So 1234.5 shows as 1,234.5, 7 shows as 7 and
        ' 0.125 shows as 0.125. The SUM uses the same format.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.TeamRoleDays = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.TEAMROLEDAYS, ColumnType.NumericControl, "Days In Role", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", summaryType:=Grids.ColumnSummaryType.SUM, format:="#####,###,###,###,##0.###", horizontalContentAlignment:=ContentAlignment.MiddleRight, summaryFormat:="#####,###,###,###,##0.###", decimalPlaces:="g3")
        ' n0 rounds to whole numbers for display, so a target of 12.6 would show as 13. No summary
        ' type is requested.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.RoleKPIDays = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.ROLEKPIDAYS, ColumnType.NumericControl, "Days In Role" & vbCrLf & "KPI Target", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, headerGroup:="Days In Role By Team Member", format:="n0", horizontalContentAlignment:=ContentAlignment.MiddleRight, decimalPlaces:="n0")
        ' Text for the status whose ID sits in RoleKPIReportStatusID, with 50 in the trailing
        ' numeric slot.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.RoleKPIReportStatusName = New CS.Controls.Grids.GridColumn(Project_DIRKPIPerformanceByTeamMemberList.Fields.ROLEKPIREPORTSTATUSNAME, ColumnType.TextBox, "Days In Role" & vbCrLf & "Performance", , Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Read, , , , , 50, headerGroup:="Days In Role By Team Member")
        ' Literal upper-case name qualified by this grid, View permission and right pin, grouped
        ' under Projects.
        Project_DIRKPIPerformanceByTeamMemberGrid_Columns.EditProjectButton = New CS.Controls.Grids.GridColumn("PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBERGRID_EDITPROJECTBUTTON", ColumnType.Button, "Project Details >>", 134, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.View, True, headerGroup:="Projects")
        ' Built after all of its columns are assigned, like the summary grid. It differs from the
        ' summary grid only in its name, its column type and its default sort on ProjectID.
        Me.Project_DIRKPIPerformanceByTeamMemberGrid = New CS.Controls.Grids.Grid(
           name:="Project_DIRKPIPerformanceByTeamMemberGrid", columns:=GetType(Project_DIRKPIPerformanceByTeamMemberGrid_Columns), defaultSortColumnName:=Project_DIRKPIPerformanceByTeamMemberList.Fields.PROJECTID, defaultGroupingEnabled:=False, autoRefresh:=False, defaultControlType:=PermissionType.View, defaultscreen:="Days In Role By Team Member", summaryFooter:=False)

        '# Define Tabs
        Me.Tabs = New CS.Layout.Tabs.TabStrip(
         tabs:=New List(Of CS.Layout.Tabs.Tab)(New CS.Layout.Tabs.Tab() {
             Me.Project_DIRKPIPerformanceByTeamMemberSummaryTab,
            Me.Project_DIRKPIPerformanceByTeamMemberTab
         }),
         defaultTab:="Project_DIRKPIPerformanceByTeamMemberSummary"
        )
        ' Needs both the finished TabStrip and the stored Configuration. It runs last, so both
        ' tabs are already inside the strip when the key handlers are attached.
        Me.Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

End Class
End Namespace
