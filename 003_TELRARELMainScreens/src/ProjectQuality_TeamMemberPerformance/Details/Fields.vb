Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Telerik.WinControls.UI
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Tabs

Namespace ProjectQuality_TeamMemberPerformance.Details

    ''' <summary>
    ''' Creates and holds every control of the QA performance screen. Every property declared in
    ''' this file has a value once New returns, and the three grids take their columns from the
    ''' nested structures below.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Assigned once in New and read-only after that.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Fields"

        '*************************************** Start Header Panel Controls Declaration ********************************************
        <Category("Header")>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

        ''' <summary>
        ''' HeaderPanelSubTitleLabel is one of three properties in this file with an Implements
        ''' clause for IFields, and all three are header labels. New gives it a 12-point font and
        ''' Color.Yellow but no Caption, so it starts with the label type's default text.
        ''' </summary>
        <Category("Header")>
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' New turns AutoSize off on this label and aligns its text TopRight. It is the only header
        ''' label whose caption is built from runtime settings rather than written as a literal.
        ''' </summary>
        <Category("Header")>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        '*************************************** End Header Panel Controls Declaration ********************************************

        '*************************************** Start Filter Panel Controls Declaration ********************************************
        <Category("Filters")>
        Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' New builds this with the caption "&amp;Filter" and Height 29, the height that every
        ''' Button control in this file uses. New sets no Name on this button or on the Clear,
        ''' Collapse and Expand buttons. The three export buttons and every filter input are given
        ''' one.
        ''' </summary>
        <Category("Filters")>
        Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' New builds this label with the same "Filters" caption, 14-point font and white colour as
        ''' FilterPanelCollapsedFilterLabel. A change to any of these three settings belongs on both
        ''' labels if they are to keep matching.
        ''' </summary>
        <Category("Filters")>
        Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label

        <Category("Filters")>
        Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' The caption is the literal "&lt;&lt;" with no ampersand, so, like "&gt;&gt;" on
        ''' FilterPanelExpandButton, it marks no access-key letter. Of the four filter panel
        ''' buttons, only Filter and Clear mark one.
        ''' </summary>
        <Category("Filters")>
        Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Gets the same Height of 29 as the collapse button declared above it. The two differ only
        ''' in their captions, "&gt;&gt;" here and "&lt;&lt;" there.
        ''' </summary>
        <Category("Filters")>
        Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' New creates this label with an empty caption, so it shows nothing until code assigns
        ''' text to it. Its font comes from GetFont(8.0F, True), the only GetFont call in this file
        ''' that passes a second argument.
        ''' </summary>
        <Category("Filters")>
        Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label
        '*************************************** End Filter Panel Controls Declaration ********************************************

        '*************************************** Start Screen Level Controls Declaration ********************************************
        Public Property AppScreenID As Integer? = 5047
        '*************************************** End Screen Level Controls Declaration ********************************************

        '*************************************** Start Workspace Panel Controls Declaration ********************************************

        Public Property Tabs As TabStrip

        ''' <summary>
        ''' Its Name, like those of the other two tabs, is the property name without the trailing
        ''' "Tab". The TabStrip built at the end of New receives the three tabs in the order they
        ''' are declared here.
        ''' </summary>
        Public Property ProjectQuality_ByTeamMemberTab As Tab

        ''' <summary>
        ''' Second tab in the TabStrip list. All three tabs get the SecurityGroup "QA Reporting".
        ''' The same string is passed to the three grids and to every column that is neither Hidden
        ''' nor a separator, apart from EditProjectButton.
        ''' </summary>
        Public Property ProjectQuality_ByTeamMemberRoleTab As Tab

        ''' <summary>
        ''' Third and last tab in the list. Its caption is "QA Breakdown", but its Name is
        ''' "ProjectQuality_Report". That is the same stem used by ProjectQuality_ReportGrid and
        ''' ProjectQuality_Report_TeamRoleIDFilterComboBox.
        ''' </summary>
        Public Property ProjectQuality_ReportTab As Tab

        ''' <summary>
        ''' New gives this button the Name "ExportProjectQuality_ByTeamMember", which is the
        ''' property name without its "Button" suffix. The other two export buttons follow the same
        ''' pattern, whereas every filter input's Name equals its property name exactly.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property ExportProjectQuality_ByTeamMemberButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' The caption marks O through "Exp&amp;ort". The property and its Name say "ByTeamRole",
        ''' while the matching tab, grid and team-role filter say "ByTeamMemberRole". A text search
        ''' on one spelling will not find the other.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property ExportProjectQuality_ByTeamRoleButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' The caption marks B through "&amp;Breakdown". Its Name ends in "TeamMemberBreakdown",
        ''' while the tab captioned "QA Breakdown" and ProjectQuality_ReportGrid are named with
        ''' "Report" instead.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property ExportProjectQuality_TeamMemberBreakdownButton As RalnoRo.WinForms.Controls.Buttons.Button

        '*************************** Start Filters ****************************

        <Category("Filters")>
        Public Property DateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

        ''' <summary>
        ''' New sets IsFilterLabel = True and Color.White on this label. Every filter label does the
        ''' same, except the two team-role labels, whose initializers set no ForeColor.
        ''' </summary>
        <Category("Filters")>
        Public Property DateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' New gives this picker the same FormatString, bounds, IsRequired, IsFilter and Height as
        ''' DateFromFilterDatePicker. Each picker carries only its own MinValue and MaxValue, and
        ''' this file sets no relation between the From value and the To value.
        ''' </summary>
        <Category("Filters")>
        Public Property DateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

        ''' <summary>
        ''' The caption names the project completed date. That date appears as a grid column only in
        ''' ProjectQuality_ReportGrid, under the two-line header "Project" over "Completed Date".
        ''' </summary>
        <Category("Filters")>
        Public Property DateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' These combo boxes sit under the "QA Reporting" category, yet they are built with
        ''' IsFilter = True like the date pickers under "Filters". Category only groups properties
        ''' in property browsers.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property TeamMemberUIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' The caption "Team Member:" matches the "Team Member" header that all three grids give
        ''' their TeamMemberUserDisplayName column. The TeamMemberUID value itself sits in a Hidden
        ''' number column in each grid.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property TeamMemberUIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' This combo box is named after an ID column, like the other combo boxes here. Each of the
        ''' three grids holds a Hidden JobTitleGroupID number column alongside a visible
        ''' JobTitleGroupName text column.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property JobTitleGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' The caption "Job Title Peer Group:" is the grids' two-line header, "Job Title" over
        ''' "Peer Group", written on one line and ended with a colon. A wording change to one would
        ''' leave the other out of step.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property JobTitleGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Created in New with Name equal to the property name, IsFilter True and Height 23, which
        ''' are the settings shared by every combo box in this file. New sets no items or data
        ''' source on any of them.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property ParentUserGroupIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' The caption "Group:" pairs with the "Group" header of the ParentUserGroupName column,
        ''' which is the same in all three grids. The ParentUserGroupID behind it is Hidden in each
        ''' grid.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property ParentUserGroupIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Each grid carries a Hidden LocationID number column. Its visible LocationName column is
        ''' headed "Current Work" over "Location".
        ''' </summary>
        <Category("QA Reporting")>
        Public Property LocationIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' The caption "Current Work Location:" is the grids' two-line LocationName header joined
        ''' onto one line and ended with a colon.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property LocationIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' This grid has two team-role filters, each with its own Name. Both labels read "Team
        ''' Role:", so on screen only their placement tells them apart.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' This label and ProjectQuality_Report_TeamRoleIDFilterComboBox_Label are the only filter
        ''' labels whose initializers set no ForeColor. Their colour is therefore the label type's
        ''' default, rather than the Color.White that the other filter labels get.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' By its name, this combo belongs with the report grid. That grid, like the role grid,
        ''' carries a Hidden TeamRoleID column and a visible "Team Role" column, while the member
        ''' grid has neither.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property ProjectQuality_Report_TeamRoleIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' New builds this label with the same "Team Role:" caption and IsFilterLabel setting as
        ''' the role grid's team-role label, and it likewise sets no ForeColor.
        ''' </summary>
        <Category("QA Reporting")>
        Public Property ProjectQuality_Report_TeamRoleIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

        '*************************** End Filters ****************************

        <Category("QA Reporting")>
        Public Property ProjectQuality_ByTeamMemberGrid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Holds the column definitions of ProjectQuality_ByTeamMemberGrid. The properties are
        ''' declared in the same order as they are assigned in New: flag columns, hidden IDs,
        ''' visible names, then rating groups between separators.
        ''' </summary>
        <Category("QA Reporting")>
        <RalnoRo.WinForms.RalnoroGridView()>
        Friend Structure ProjectQuality_ByTeamMemberGrid_Columns

            ''' <summary>
            ''' Shared properties belong to the structure type, not to a Fields instance. One set of
            ''' these column objects exists per process, and every run of New replaces all of them,
            ''' for every Fields object at once.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' COLUMN_HASCHANGED and the other five COLUMN_ entries get literal strings as their
            ''' names in New. Unlike the data columns, they take no name from any list's Fields.
            ''' </summary>
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Although it is named as a button, COLUMN_ERRORBUTTON is built in New with
            ''' ColumnType.Text. Only the edit column at the end of each structure uses
            ''' ColumnType.Button.
            ''' </summary>
            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' These ID columns are assigned in New as Hidden number columns. The visible name
            ''' columns follow them.
            ''' </summary>
            Public Shared Property [JobTitleGroupID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [LocationID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [ParentUserGroupID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' TeamMemberUID's name, ProjectQuality_ByTeamMemberList.Fields.TEAMMEMBERUID, is also
            ''' the third argument that New passes to the Grid constructor for this grid.
            ''' </summary>
            Public Shared Property [TeamMemberUID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' This is the first visible column of this grid: a Text column headed "Team Member",
            ''' with 152 in the eleventh argument. That is the largest number in that position among
            ''' this grid's columns.
            ''' </summary>
            Public Shared Property [TeamMemberUserDisplayName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' JobTitleName has no ID column of its own in this structure. Only its peer group is
            ''' carried, through the Hidden JobTitleGroupID.
            ''' </summary>
            Public Shared Property [JobTitleName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [JobTitleGroupName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' ParentUserGroupName is the visible partner of the Hidden ParentUserGroupID declared
            ''' above. New heads it simply "Group".
            ''' </summary>
            Public Shared Property [ParentUserGroupName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' LocationName passes 25 in the eleventh argument, where the job title, peer group and
            ''' group name columns each pass 35.
            ''' </summary>
            Public Shared Property [LocationName] As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' This separator marks the end of the name block. The rating count follows it alone,
            ''' before the next separator.
            ''' </summary>
            Public Shared Property PostSeparator119110 As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' TotalRatingCount is the only Number column in this grid formatted with "n0". Every
            ''' rating average in this grid uses two decimals instead.
            ''' </summary>
            Public Shared Property [TotalRatingCount] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' This separator sits between the count and the overall average. New gives every
            ''' separator the literal name of its own property, so PostSeparator119189 is also the
            ''' column's name string.
            ''' </summary>
            Public Shared Property PostSeparator119189 As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The overall average stands alone between PostSeparator119189 and
            ''' PostSeparator119171, and the three component averages come after it.
            ''' </summary>
            Public Shared Property [AverageQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PostSeparator119171 As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The work, paper and comms averages follow one another with no separator between
            ''' them, so the three read as one group.
            ''' </summary>
            Public Shared Property [AverageWorkQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [AveragePaperQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [AverageCommsQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' This separator divides the member's own averages from the peer group averages that
            ''' mirror them.
            ''' </summary>
            Public Shared Property PostSeparator119093 As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' The peer group averages mirror the member averages above in the same order: overall,
            ''' work, working paper, then comms and critical thinking.
            ''' </summary>
            Public Shared Property [AveragePeerGroupQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' Splits the peer overall average from the three peer components. This is the same
            ''' layout that PostSeparator119171 gives the member averages.
            ''' </summary>
            Public Shared Property PostSeparator119170 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [AveragePeerGroupWorkQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [AveragePeerGroupPaperQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' This is the last rating column in this structure. Only the pinned edit button is
            ''' declared after it.
            ''' </summary>
            Public Shared Property [AveragePeerGroupCommsQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' The edit column is the only one in this structure built with ColumnType.Button,
            ''' PermissionType.Full and True in the seventh argument. New pins it to the right.
            ''' </summary>
            Public Shared Property EditProjectQuality_TeamMemberPerformanceButton As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure

        <Category("QA Reporting")>
        Public Property ProjectQuality_ByTeamMemberRoleGrid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Column definitions of ProjectQuality_ByTeamMemberRoleGrid. The declaration order matches
        ''' the assignment order in New, as in the member grid's structure.
        ''' </summary>
        <Category("QA Reporting")>
        <RalnoRo.WinForms.RalnoroGridView()>
        Friend Structure ProjectQuality_ByTeamMemberRoleGrid_Columns

            ''' <summary>
            ''' Like the member grid's columns, these are Shared and are replaced each time a Fields
            ''' is constructed.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The ID block of this grid is the member grid's four Hidden IDs in the same order,
            ''' with TeamRoleID added after TeamMemberUID.
            ''' </summary>
            Public Shared Property [JobTitleGroupID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [LocationID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [ParentUserGroupID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' In this grid, the Grid constructor also receives TEAMMEMBERUID as its third
            ''' argument, not TEAMROLEID, even though rows here also carry a TeamRoleID.
            ''' </summary>
            Public Shared Property [TeamMemberUID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The role grid adds TeamRoleID here and TeamRoleName after the display name. Every
            ''' other column matches the member grid's by name and order.
            ''' </summary>
            Public Shared Property [TeamRoleID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [TeamMemberUserDisplayName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' TeamRoleName sits between the display name and the job title. Like LocationName, it
            ''' passes 25 in the eleventh argument.
            ''' </summary>
            Public Shared Property [TeamRoleName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' From JobTitleName onwards, the visible columns match the member grid's in name,
            ''' header, numbers and order. Only the list the names come from differs.
            ''' </summary>
            Public Shared Property [JobTitleName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [JobTitleGroupName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [ParentUserGroupName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [LocationName] As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Closes the name block, as PostSeparator119110 does in the member grid. The separator
            ''' names differ between the grids, while their positions match.
            ''' </summary>
            Public Shared Property PostSeparator119106 As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property [TotalRatingCount] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PostSeparator119188 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [AverageQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PostSeparator119176 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [AverageWorkQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [AveragePaperQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [AverageCommsQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property PostSeparator119079 As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property [AveragePeerGroupQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property PostSeparator119175 As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [AveragePeerGroupWorkQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [AveragePeerGroupPaperQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [AveragePeerGroupCommsQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' This has the same property name as the member grid's edit column, but New gives it a
            ''' different column name. It also has the header "QA Breakdown &gt;&gt;" and passes 115
            ''' in the fourth argument, where the member grid passes 134.
            ''' </summary>
            Public Shared Property EditProjectQuality_TeamMemberPerformanceButton As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure

        <Category("QA Reporting")>
        Public Property ProjectQuality_ReportGrid As RalnoRo.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Column definitions of ProjectQuality_ReportGrid. The declaration order matches the
        ''' assignment order in New.
        ''' </summary>
        <Category("QA Reporting")>
        <RalnoRo.WinForms.RalnoroGridView()>
        Friend Structure ProjectQuality_ReportGrid_Columns

            ''' <summary>
            ''' These Shared columns are replaced on every construction of a Fields, like those of
            ''' the other two grids.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn

            Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' JobTitleGroupID, LocationID and ParentUserGroupID open the ID block in all three
            ''' grids, in this order.
            ''' </summary>
            Public Shared Property [JobTitleGroupID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [LocationID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [ParentUserGroupID] As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' The report grid carries ProjectID and ProjectQualityID, plus single Work, Paper and
            ''' Comms ratings. It has no rating count and no peer group averages, which the other
            ''' two grids hold.
            ''' </summary>
            Public Shared Property [ProjectID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [ProjectQualityID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [TeamMemberUID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [TeamRoleID] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' ProjectFullName is the first visible column of this grid and is headed "Project". It
            ''' has 220 in the eleventh argument, which is the largest number in that position in
            ''' any of the three grids.
            ''' </summary>
            Public Shared Property [ProjectFullName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' ProjectCompletedDate is declared as ColumnType.Text, yet it carries "dd MMM yyyy" in
            ''' both format arguments. It is also the only column in the three grids aligned
            ''' MiddleCenter.
            ''' </summary>
            Public Shared Property [ProjectCompletedDate] As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Separates the two project columns from the member and role columns that follow.
            ''' </summary>
            Public Shared Property PostSeparator118919 As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' This column has the same "Team Member" header and 152 in the eleventh argument as in
            ''' the other two grids, though here it comes after the project block.
            ''' </summary>
            Public Shared Property [TeamMemberUserDisplayName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [TeamRoleName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' The columns from TeamRoleName to LocationName repeat the role grid's headers and
            ''' eleventh-argument numbers: 25, 35, 35, 35 and 25.
            ''' </summary>
            Public Shared Property [JobTitleName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [JobTitleGroupName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [ParentUserGroupName] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [LocationName] As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Closes the name block before the single overall average.
            ''' </summary>
            Public Shared Property PostSeparator119074 As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' This is the report grid's only average column. The three ratings after it are single
            ''' values, not averages.
            ''' </summary>
            Public Shared Property [AverageQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Sets the overall average apart from the three single ratings.
            ''' </summary>
            Public Shared Property PostSeparator119177 As RalnoRo.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' The three single ratings are the only columns in this file that use the "##0.###"
            ''' pattern with "g3". The averages in all three grids use "##0.00" with "n2".
            ''' </summary>
            Public Shared Property [WorkQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [PaperQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [CommsQualityRating] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' ShortAssessmentNotes is the visible notes column. AssessmentNotes below is assigned
            ''' as Hidden in New.
            ''' </summary>
            Public Shared Property [ShortAssessmentNotes] As RalnoRo.WinForms.Controls.Grids.GridColumn
            Public Shared Property [AssessmentNotes] As RalnoRo.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' EditProjectButton is the only button column whose property name differs from the
            ''' other grids' EditProjectQuality_TeamMemberPerformanceButton. It is declared last,
            ''' and New pins it to the right.
            ''' </summary>
            Public Shared Property [EditProjectButton] As RalnoRo.WinForms.Controls.Grids.GridColumn

        End Structure

#End Region

        ''' <summary>
        ''' Builds controls in a fixed order: header, filter panel, tabs and export buttons, and
        ''' filter inputs. Each grid then gets its columns before the grid itself, and the TabStrip
        ''' comes last because its list must hold the three tabs already created.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' _cfg is kept for the UseCustomKeyHandlers call at the end of New. That call is its
            ' only use in this file.
            _cfg = configuration


#Region "Default Control Parameters"

            '*************************************** Start Header Panel Controls Defaults ********************************************
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14.0F), .ForeColor = Color.White, .Caption = "QA Performance"}
            ' Font sizes step down across the three header labels: 14 for the title, 12 here, and
            ' 8.25 for the user info. The title and user-info text is white, while this one is
            ' yellow.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12.0F), .ForeColor = Color.Yellow}
            ' The caption is built once, here, so it keeps the name and role of the user who was
            ' current when this Fields was made. VB's & treats a Nothing string as empty, so a
            ' missing display name gives a caption starting with " - ". 8.25 is the classic
            ' Windows Forms default font size.
            HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            '*************************************** End Header Panel Controls Defaults ********************************************

            '*************************************** Start Filter Panel Controls Defaults ********************************************
            FilterPanelExpandedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F), .ForeColor = Color.White}
            ' Same caption, font and colour as the expanded label, but with text turned vertical.
            FilterPanelCollapsedFilterLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0F), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' Collapse and Expand get only a caption and Height 29. Among the buttons in this
            ' file, only the three export buttons also receive a Name, a SecurityGroup and an
            ' IsDataAction setting.
            FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
            ' Expand mirrors Collapse: it has the same Height, no Name, and a symbol caption with
            ' no access key.
            FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
            ' "&Filter" and "C&lear" mark F and L. Neither letter is used by the export buttons'
            ' E, O and B.
            FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
            ' Clear is built exactly like Filter apart from its caption. New attaches no event
            ' handlers to any control in this file.
            FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
            ' FromArgb with three arguments gives an opaque colour, here a light yellow near the
            ' subtitle's Color.Yellow.
            Filter_ValidationLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "", .Font = StyleHelper.GetFont(8.0F, True), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' DesignPermissionType Full is set on these three labels and on every filter control
            ' and label below. The header labels and the four filter panel buttons have no such
            ' line.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            ' Each DesignPermissionType line runs after its control's With initializer, because it
            ' reaches ControlPermissions through the object that the initializer has just created.
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Full
            '*************************************** End Filter Panel Controls Defaults ********************************************

            '*************************************** Start Workspace Panel Controls Defaults ********************************************
            ProjectQuality_ByTeamMemberTab = New Tab With {.Name = "ProjectQuality_ByTeamMember", .Caption = "QA By Team Member"}
            ' The Name set just above, "ProjectQuality_ByTeamMember", appears again as the last
            ' argument of the TabStrip at the end of New. Keep the two strings equal if either one
            ' changes.
            ProjectQuality_ByTeamMemberTab.ControlPermissions.SecurityGroup = "QA Reporting"

            ' The caption matches the member grid's button header "QA By Team Role >>" without the
            ' arrows.
            ProjectQuality_ByTeamMemberRoleTab = New Tab With {.Name = "ProjectQuality_ByTeamMemberRole", .Caption = "QA By Team Role"}
            ' Each tab's SecurityGroup is set in a separate statement after its With initializer.
            ' Every ControlPermissions setting in this file is written the same way.
            ProjectQuality_ByTeamMemberRoleTab.ControlPermissions.SecurityGroup = "QA Reporting"

            ' The caption matches the role grid's button header "QA Breakdown >>" without the
            ' arrows.
            ProjectQuality_ReportTab = New Tab With {.Name = "ProjectQuality_Report", .Caption = "QA Breakdown"}
            ProjectQuality_ReportTab.ControlPermissions.SecurityGroup = "QA Reporting"

            ' All three export buttons set IsDataAction = False. Their ampersand letters (E here,
            ' O and B on the next two, F and L on the filter buttons) are all different, so a new
            ' caption should pick a letter none of these use.
            ExportProjectQuality_ByTeamMemberButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "&Export QA By Team Member to Excel", .Height = 29, .Name = "ExportProjectQuality_ByTeamMember", .IsDataAction = False}
            ' The three export buttons, like the three tabs, get the SecurityGroup "QA Reporting",
            ' and none of them gets a DesignPermissionType line.
            ExportProjectQuality_ByTeamMemberButton.ControlPermissions.SecurityGroup = "QA Reporting"

            ' Built like the member export button. Only the caption, with its O access key, and
            ' the Name differ.
            ExportProjectQuality_ByTeamRoleButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Exp&ort QA By Team Role to Excel", .Height = 29, .Name = "ExportProjectQuality_ByTeamRole", .IsDataAction = False}
            ExportProjectQuality_ByTeamRoleButton.ControlPermissions.SecurityGroup = "QA Reporting"

            ' Built like the other two export buttons: Height 29, IsDataAction False, and a Name
            ' without the "Button" suffix.
            ExportProjectQuality_TeamMemberBreakdownButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Caption = "Export QA &Breakdown to Excel", .Height = 29, .Name = "ExportProjectQuality_TeamMemberBreakdown", .IsDataAction = False}
            ExportProjectQuality_TeamMemberBreakdownButton.ControlPermissions.SecurityGroup = "QA Reporting"

            '*************************** Start Filters ****************************

            DateFromFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "DateFromFilterDatePicker", .FormatString = "dd MMM yyyy", .IsRequired = True, .MinValue = CType("01/01/1900", Date), .MaxValue = CType("01/01/2050", Date), .IsFilter = True, .Height = 23}
            ' Both limits come from CType on a string, which parses in the current culture. Day
            ' and month are both 01, so the result is 1 January whether the culture reads day or
            ' month first.
            DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            ' Only the two date labels end in " *", and only the two date pickers set IsRequired.
            ' Keep the asterisk and IsRequired in step.
            DateFromFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Project Completed Date From: *"}
            ' The date labels and pickers each get their own DesignPermissionType line. So does
            ' every combo box and label below, one line per control.
            DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            DateToFilterDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "DateToFilterDatePicker", .FormatString = "dd MMM yyyy", .IsRequired = True, .MinValue = CType("01/01/1900", Date), .MaxValue = CType("01/01/2050", Date), .IsFilter = True, .Height = 23}
            ' This picker has the same limits, format and IsRequired setting as the From picker.
            ' Change both together so the two ends of the range accept the same dates.
            DateToFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            ' The caption differs from the From label only in having "To" in place of "From", and
            ' it keeps the trailing " *".
            DateToFilterDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Project Completed Date To: *"}
            DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            ' This is the first of six combo boxes. Each one sets only Name, IsFilter and Height,
            ' while the date pickers also set FormatString, IsRequired and date bounds.
            TeamMemberUIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TeamMemberUIDFilterComboBox", .IsFilter = True, .Height = 23}
            TeamMemberUIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            ' Like every filter label, this one sets IsFilterLabel True. Its caption ends in a
            ' colon with no asterisk, which matches the combo boxes setting no IsRequired.
            TeamMemberUIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Team Member:"}
            TeamMemberUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            JobTitleGroupIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "JobTitleGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
            JobTitleGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            JobTitleGroupIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Job Title Peer Group:"}
            JobTitleGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            ParentUserGroupIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ParentUserGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
            ParentUserGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            ParentUserGroupIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Group:"}
            ParentUserGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            LocationIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            LocationIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .ForeColor = Color.White, .Caption = "Current Work Location:"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .Caption = "Team Role:"}
            ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            ' The report grid's team-role combo and its label are the last controls built before
            ' the grid columns. Every control above this point exists before any grid is created.
            ProjectQuality_Report_TeamRoleIDFilterComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ProjectQuality_Report_TeamRoleIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProjectQuality_Report_TeamRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            ProjectQuality_Report_TeamRoleIDFilterComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.IsFilterLabel = True, .Caption = "Team Role:"}
            ProjectQuality_Report_TeamRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Full

            '*************************** End Filters ****************************

#End Region

            ' The six COLUMN_ columns use literal string names, identical in all three grids, and
            ' all are Hidden text columns.
            ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This uses the same arguments as COLUMN_ISVALID above, except for the name string.
            ' The same holds for COLUMN_ISDELETED and COLUMN_ERRORFLAG.
            ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only COLUMN_ entry pinned to the left, and it passes 21 where the other
            ' five pass Nothing. The same holds in all three grids.
            ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ERRORTEXT goes back to Nothing and PinnedColumnPosition.None after the pinned
            ' error button, like the first four flag columns.
            ProjectQuality_ByTeamMemberGrid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Fields here is the nested Fields of ProjectQuality_ByTeamMemberList, not this class.
            ' Every data column of this grid takes its name from that list, so a line copied from
            ' one of the other two grids needs its list prefix changed.
            ProjectQuality_ByTeamMemberGrid_Columns.JobTitleGroupID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.JOBTITLEGROUPID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberGrid_Columns.LocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.LOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberGrid_Columns.ParentUserGroupID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.PARENTUSERGROUPID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This name is also passed below as the Grid's third argument, so the name the grid
            ' receives there matches a column assigned in its own structure.
            ProjectQuality_ByTeamMemberGrid_Columns.TeamMemberUID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.TEAMMEMBERUID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible columns pass Read permission and "QA Reporting". The COLUMN_ and ID columns
            ' above are Hidden and pass Nothing in that position.
            ProjectQuality_ByTeamMemberGrid_Columns.TeamMemberUserDisplayName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.TEAMMEMBERUSERDISPLAYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Team Member", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 152, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The visible name columns put their number (35 here) in the eleventh argument, with
            ' Nothing in the fourth. The rating, separator and button columns put theirs in the
            ' fourth. A new column should keep its number in the slot used by columns like it.
            ProjectQuality_ByTeamMemberGrid_Columns.JobTitleName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.JOBTITLENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Job Title", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header into two lines, "Job Title" over "Peer Group". The other
            ' two-line headers in these grids work the same way.
            ProjectQuality_ByTeamMemberGrid_Columns.JobTitleGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.JOBTITLEGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Job Title" & vbCrLf & "Peer Group", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The group name column is headed simply "Group" and passes 35, the same as the two
            ' job title columns.
            ProjectQuality_ByTeamMemberGrid_Columns.ParentUserGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.PARENTUSERGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Group", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' LocationName passes 25, the smallest number among this grid's name columns, and
            ' splits its header over two lines with vbCrLf.
            ProjectQuality_ByTeamMemberGrid_Columns.LocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.LOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Current Work" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Every separator column here passes the same 5 and Read permission. No two separator
            ' names repeat across the three grids.
            ProjectQuality_ByTeamMemberGrid_Columns.PostSeparator119110 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator119110", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "n0" rounds to a whole number with culture group separators, so 1234 shows as 1,234.
            ' The rating count is the only column here formatted this way.
            ProjectQuality_ByTeamMemberGrid_Columns.TotalRatingCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.TOTALRATINGCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Total Quality" & vbCrLf & "Assessments", 60, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Separator names are literal strings, like the COLUMN_ names, and each one matches
            ' its property name.
            ProjectQuality_ByTeamMemberGrid_Columns.PostSeparator119189 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator119189", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The custom format always shows two decimals, a leading zero, and group separators
            ' from the current culture. For example, 3.456 shows as 3.46, 0.5 as 0.50 and 1234.5
            ' as 1,234.50. "n2" gives the same output for these values.
            ProjectQuality_ByTeamMemberGrid_Columns.AverageQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Quality" & vbCrLf & "Rating", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' Separators pass Nothing as their header and as their security group. The data
            ' columns beside them pass a header and "QA Reporting".
            ProjectQuality_ByTeamMemberGrid_Columns.PostSeparator119171 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator119171", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' With a comma group separator and a point decimal mark, 4.1666 shows as 4.17 and 0
            ' shows as 0.00. The leading zero comes from the 0 placed before the point.
            ProjectQuality_ByTeamMemberGrid_Columns.AverageWorkQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEWORKQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Quality" & vbCrLf & "of Work", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ByTeamMemberGrid_Columns.AveragePaperQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEPAPERQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Quality" & vbCrLf & "of Working Paper", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' Here "&" is part of the header text "Avg Comms &". The & operators outside the
            ' quotes only join it to vbCrLf and the second line.
            ProjectQuality_ByTeamMemberGrid_Columns.AverageCommsQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGECOMMSQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Comms &" & vbCrLf & "Critical Thinking", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ByTeamMemberGrid_Columns.PostSeparator119093 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator119093", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The peer averages use the same header pattern, with "Avg Peer Group" as the first
            ' line. They also use the same 90 and the same two-decimal formats as the member
            ' averages.
            ProjectQuality_ByTeamMemberGrid_Columns.AveragePeerGroupQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEPEERGROUPQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Peer Group" & vbCrLf & "Quality Rating", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ByTeamMemberGrid_Columns.PostSeparator119170 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator119170", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberGrid_Columns.AveragePeerGroupWorkQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEPEERGROUPWORKQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Peer Group" & vbCrLf & "Quality of Work", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ByTeamMemberGrid_Columns.AveragePeerGroupPaperQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEPEERGROUPPAPERQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Peer Group" & vbCrLf & "Quality of Working Paper", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ByTeamMemberGrid_Columns.AveragePeerGroupCommsQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberList.Fields.AVERAGEPEERGROUPCOMMSQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Peer Group" & vbCrLf & "Comms & Critical Thinking", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' The header text repeats the caption of the "QA By Team Role" tab plus " >>", so
            ' change both together. The column name includes the grid name, which gives this
            ' button and the role grid's button of the same property name different names.
            ' PinnedColumnPosition.Right fixes it at the right edge.
            ProjectQuality_ByTeamMemberGrid_Columns.EditProjectQuality_TeamMemberPerformanceButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("PROJECTQUALITY_BYTEAMMEMBERGRID_EDITPROJECTQUALITY_TEAMMEMBERPERFORMANCEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "QA By Team Role >>", 134, PinnedColumnPosition.Right, Security.PermissionType.Full, True, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid receives only the structure's type, not the column values. Any Shared
            ' column property of that structure not yet assigned by this line is still Nothing, so
            ' a column added to the structure belongs with the assignments above this line.
            ProjectQuality_ByTeamMemberGrid = New RalnoRo.WinForms.Controls.Grids.Grid("ProjectQuality_ByTeamMemberGrid", GetType(ProjectQuality_ByTeamMemberGrid_Columns), ProjectQuality_ByTeamMemberList.Fields.TEAMMEMBERUID, Security.PermissionType.Full, False, False, False, False, False, False, "QA Reporting", False, Nothing, Nothing, Nothing, False, False)

            ' The role grid's six flag columns are line-for-line copies of the member grid's. They
            ' are written to this structure's own Shared properties.
            ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Data column names in this grid come from ProjectQuality_ByTeamMemberRoleList.Fields.
            ' A line copied from the member grid compiles against the wrong list unless the prefix
            ' is changed.
            ProjectQuality_ByTeamMemberRoleGrid_Columns.JobTitleGroupID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.JOBTITLEGROUPID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.LocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.LOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.ParentUserGroupID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.PARENTUSERGROUPID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamMemberUID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.TEAMMEMBERUID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TeamRoleID is assigned between TeamMemberUID and TeamMemberUserDisplayName, which is
            ' the same place it is declared in the structure.
            ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamRoleID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.TEAMROLEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamMemberUserDisplayName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.TEAMMEMBERUSERDISPLAYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Team Member", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 152, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The header "Team Role" matches the "Team Role:" caption of the role grid's team-role
            ' filter label.
            ProjectQuality_ByTeamMemberRoleGrid_Columns.TeamRoleName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.TEAMROLENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Team Role", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.JobTitleName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.JOBTITLENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Job Title", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.JobTitleGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.JOBTITLEGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Job Title" & vbCrLf & "Peer Group", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.ParentUserGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.PARENTUSERGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Group", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.LocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.LOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Current Work" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.PostSeparator119106 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator119106", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the same "n0" count column as in the member grid, now named from the role
            ' list.
            ProjectQuality_ByTeamMemberRoleGrid_Columns.TotalRatingCount = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.TOTALRATINGCOUNT, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Total Quality" & vbCrLf & "Assessments", 60, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.PostSeparator119188 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator119188", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.AverageQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Quality" & vbCrLf & "Rating", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.PostSeparator119176 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator119176", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.AverageWorkQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEWORKQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Quality" & vbCrLf & "of Work", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.AveragePaperQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEPAPERQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Quality" & vbCrLf & "of Working Paper", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.AverageCommsQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGECOMMSQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Comms &" & vbCrLf & "Critical Thinking", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.PostSeparator119079 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator119079", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The peer averages in this grid repeat the member grid's headers, numbers and
            ' formats. Only the list prefix differs.
            ProjectQuality_ByTeamMemberRoleGrid_Columns.AveragePeerGroupQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEPEERGROUPQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Peer Group" & vbCrLf & "Quality Rating", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.PostSeparator119175 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator119175", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.AveragePeerGroupWorkQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEPEERGROUPWORKQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Peer Group" & vbCrLf & "Quality of Work", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.AveragePeerGroupPaperQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEPEERGROUPPAPERQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Peer Group" & vbCrLf & "Quality of Working Paper", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ByTeamMemberRoleGrid_Columns.AveragePeerGroupCommsQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ByTeamMemberRoleList.Fields.AVERAGEPEERGROUPCOMMSQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Peer Group" & vbCrLf & "Comms & Critical Thinking", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' The header text repeats the "QA Breakdown" tab caption plus " >>". The column name
            ' differs from the member grid's button only in its grid part, so the two names stay
            ' distinct.
            ProjectQuality_ByTeamMemberRoleGrid_Columns.EditProjectQuality_TeamMemberPerformanceButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("PROJECTQUALITY_BYTEAMMEMBERROLEGRID_EDITPROJECTQUALITY_TEAMMEMBERPERFORMANCEBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "QA Breakdown >>", 115, PinnedColumnPosition.Right, Security.PermissionType.Full, True, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Passes TEAMMEMBERUID from the role list in the third argument, as the member grid
            ' does from its own list.
            ProjectQuality_ByTeamMemberRoleGrid = New RalnoRo.WinForms.Controls.Grids.Grid("ProjectQuality_ByTeamMemberRoleGrid", GetType(ProjectQuality_ByTeamMemberRoleGrid_Columns), ProjectQuality_ByTeamMemberRoleList.Fields.TEAMMEMBERUID, Security.PermissionType.Full, False, False, False, False, False, False, "QA Reporting", False, Nothing, Nothing, Nothing, False, False)

            ' The report grid's flag columns match the other grids' flag columns line for line,
            ' including the pinned COLUMN_ERRORBUTTON.
            ProjectQuality_ReportGrid_Columns.COLUMN_ISVALID = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.COLUMN_HASCHANGED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.COLUMN_ISDELETED = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.COLUMN_ERRORFLAG = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.COLUMN_ERRORBUTTON = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.COLUMN_ERRORTEXT = New RalnoRo.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Data column names in this grid come from ProjectQuality_ReportList.Fields, the third
            ' list used in this constructor. Keep the prefix when copying lines in from the other
            ' grids.
            ProjectQuality_ReportGrid_Columns.JobTitleGroupID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.JOBTITLEGROUPID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.LocationID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.LOCATIONID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.ParentUserGroupID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.PARENTUSERGROUPID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ProjectID and ProjectQualityID exist only in this grid. Both are Hidden Number
            ' columns, like the other IDs.
            ProjectQuality_ReportGrid_Columns.ProjectID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.PROJECTID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.ProjectQualityID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.PROJECTQUALITYID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TeamMemberUID is Hidden here as in the other grids, though in this grid it is not
            ' the name passed to the Grid constructor.
            ProjectQuality_ReportGrid_Columns.TeamMemberUID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.TEAMMEMBERUID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TeamRoleID closes the Hidden ID block here. That block is seven columns long,
            ' against four in the member grid and five in the role grid.
            ProjectQuality_ReportGrid_Columns.TeamRoleID = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.TEAMROLEID, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ProjectFullName passes 220 in the eleventh argument, with Nothing in the fourth,
            ' like the other visible name columns.
            ProjectQuality_ReportGrid_Columns.ProjectFullName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.PROJECTFULLNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Project", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 220, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Both format strings give a two-digit day, the abbreviated month name and a
            ' four-digit year. MMM takes the month abbreviation from the current culture, as the
            ' date pickers' FormatString does.
            ProjectQuality_ReportGrid_Columns.ProjectCompletedDate = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.PROJECTCOMPLETEDDATE, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Project" & vbCrLf & "Completed Date", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' This separator closes the project block, ahead of the member and role columns.
            ProjectQuality_ReportGrid_Columns.PostSeparator118919 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator118919", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' In this grid the member columns follow the project name and completed date, after
            ' separator 118919. In the other two grids the member name is the first visible
            ' column.
            ProjectQuality_ReportGrid_Columns.TeamMemberUserDisplayName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.TEAMMEMBERUSERDISPLAYNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Team Member", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 152, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TeamRoleName follows the display name here, as in the role grid, and passes 25 in
            ' the eleventh argument.
            ProjectQuality_ReportGrid_Columns.TeamRoleName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.TEAMROLENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Team Role", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.JobTitleName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.JOBTITLENAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Job Title", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.JobTitleGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.JOBTITLEGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Job Title" & vbCrLf & "Peer Group", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.ParentUserGroupName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.PARENTUSERGROUPNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Group", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 35, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.LocationName = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.LOCATIONNAME, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Current Work" & vbCrLf & "Location", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 25, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ProjectQuality_ReportGrid_Columns.PostSeparator119074 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator119074", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only average in this grid. It is built with the same header, 90 and
            ' formats as the overall average in the other two grids.
            ProjectQuality_ReportGrid_Columns.AverageQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.AVERAGEQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Avg Quality" & vbCrLf & "Rating", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ProjectQuality_ReportGrid_Columns.PostSeparator119177 = New RalnoRo.WinForms.Controls.Grids.GridColumn("PostSeparator119177", RalnoRo.WinForms.Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Single ratings use up to three decimals with trailing zeros dropped, so 4 shows as
            ' 4, 4.5 as 4.5 and 3.1254 as 3.125. "g3" keeps three significant digits instead, so
            ' 3.1254 gives 3.13 and 12.34 gives 12.3.
            ProjectQuality_ReportGrid_Columns.WorkQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.WORKQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Quality of" & vbCrLf & "Work", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' The second header line here starts with a space, " Working Paper"; no other header
            ' in the three grids has one. Under "##0.###", 1234.5678 shows as 1,234.568. "g3"
            ' switches to exponent form once a value needs more than three integer digits, so
            ' 1234.5 gives 1.23E+03.
            ProjectQuality_ReportGrid_Columns.PaperQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.PAPERQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Quality of" & vbCrLf & " Working Paper", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' The two-line header here puts "Comms & Critical" on the first line and "Thinking" on
            ' the second. The average columns split it after "Avg Comms &" instead.
            ProjectQuality_ReportGrid_Columns.CommsQualityRating = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.COMMSQUALITYRATING, RalnoRo.WinForms.Controls.Grids.ColumnType.Number, "Comms & Critical" & vbCrLf & "Thinking", 90, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' ShortAssessmentNotes passes 103 in the eleventh argument and no format strings. It
            ' is the last visible data column, before the Hidden full notes and the pinned edit
            ' button.
            ProjectQuality_ReportGrid_Columns.ShortAssessmentNotes = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.SHORTASSESSMENTNOTES, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, "Assessment Notes", Nothing, PinnedColumnPosition.None, Security.PermissionType.Read, False, False, False, False, 103, Nothing, Nothing, "QA Reporting", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The full notes are Hidden, while ShortAssessmentNotes shows under the "Assessment
            ' Notes" header.
            ProjectQuality_ReportGrid_Columns.AssessmentNotes = New RalnoRo.WinForms.Controls.Grids.GridColumn(ProjectQuality_ReportList.Fields.ASSESSMENTNOTES, RalnoRo.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, Security.PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only column in the three grids passing "Projects" where all the others
            ' pass "QA Reporting" or Nothing. Like the other two button columns, its name includes
            ' the grid name.
            ProjectQuality_ReportGrid_Columns.EditProjectButton = New RalnoRo.WinForms.Controls.Grids.GridColumn("PROJECTQUALITY_REPORTGRID_EDITPROJECTBUTTON", RalnoRo.WinForms.Controls.Grids.ColumnType.Button, "Project Details >>", 134, PinnedColumnPosition.Right, Security.PermissionType.Full, True, False, False, False, Nothing, Nothing, Nothing, "Projects", RalnoRo.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Passes PROJECTQUALITYID in the third argument, where the other two grids pass
            ' TEAMMEMBERUID from their own lists.
            ProjectQuality_ReportGrid = New RalnoRo.WinForms.Controls.Grids.Grid("ProjectQuality_ReportGrid", GetType(ProjectQuality_ReportGrid_Columns), ProjectQuality_ReportList.Fields.PROJECTQUALITYID, Security.PermissionType.Full, False, False, False, False, False, False, "QA Reporting", False, Nothing, Nothing, Nothing, False, False)

            '*************************************** End Workspace Panel Controls Defaults ********************************************

            Tabs = New TabStrip(New List(Of Tab)({ProjectQuality_ByTeamMemberTab,
                                                  ProjectQuality_ByTeamMemberRoleTab,
                                                  ProjectQuality_ReportTab
                                                 }), "ProjectQuality_ByTeamMember")
            ' This call comes after the TabStrip statement because Tabs is Nothing until that
            ' statement runs. It passes the configuration that New stored in _cfg.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

    End Class
End Namespace
