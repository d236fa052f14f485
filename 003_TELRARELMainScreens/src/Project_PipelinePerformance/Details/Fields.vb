Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace Project_PipelinePerformance.Details
    ''' <summary>
    ''' Holds every control of the pipeline and performance Details screen. All of them are created
    ''' in the constructor, so each property is Nothing until New has run. The header, filter-panel
    ''' and tab members implement IFields, so shared screen code can reach them through the
    ''' interface. The export buttons, filters and grids are public properties of this class only.
    ''' </summary>
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Assigned once in the constructor and read by the tab strip's key handlers at the end of
        ''' New. Being ReadOnly, it cannot be replaced after construction.
        ''' </summary>
        Private Shadows ReadOnly _cfg As Configuration

#Region " Header controls "
        ''' <summary>
        ''' Of all the properties in this class, only the three header labels carry an Implements
        ''' IFields clause. So these are the members that shared screen code can reach through the
        ''' interface alone. New gives this one a fixed caption and 14-point white text, and nothing
        ''' else in the class touches it later. Any other title has to be written by the code that
        ''' holds the instance.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' New sets only a 12-point font and a yellow ForeColor on the subtitle, and it never
        ''' assigns a caption. The text this label shows must therefore come from code outside this
        ''' class once the instance exists. The property is writable, so that code can also swap in
        ''' a whole new label, and the replacement keeps none of these style settings.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The caption is the user's display name and role joined by a spaced hyphen, so a name N
        ''' and a role R show as "N - R". AutoSize is off and the alignment is TopRight. The label's
        ''' size therefore comes from the layout rather than from the caption length, and the text
        ''' sits against its top-right corner.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
#End Region

#Region " Filter controls "
        ''' <summary>
        ''' The seven filter-panel members below have no Implements clause, so code that holds only
        ''' an IFields reference cannot see them and must use the Fields type itself. New assigns
        ''' all seven. The four buttons among them share Height 29, the same height as the five
        ''' export buttons, while the filter inputs further down use 23.
        ''' </summary>
        Public Property FilterPanelClearButton As Controls.Buttons.Button
        ''' <summary>
        ''' Filter and Clear are plain Controls.Buttons.Button objects that get only a caption and a
        ''' height. This class attaches no click handling to either of them. Unlike the export
        ''' buttons, neither receives a security group, so what they do and who may use them are
        ''' decided by the code that reads these properties.
        ''' </summary>
        Public Property FilterPanelFilterButton As Controls.Buttons.Button
        ''' <summary>
        ''' The expanded and collapsed Filters labels are two separate controls, not one label whose
        ''' orientation changes. Each panel state therefore has its own control, and a style change
        ''' meant for both states has to be made on both labels.
        ''' </summary>
        Public Property FilterPanelExpandedFilterLabel As Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As Controls.Labels.Label
        ''' <summary>
        ''' Collapse and expand are a pair with the captions &lt;&lt; and &gt;&gt;. Neither caption
        ''' has an ampersand, so unlike Filter and Clear these buttons carry no access key. New does
        ''' not link them to the Filters labels or to each other, so which one is shown, and when,
        ''' is decided outside this class.
        ''' </summary>
        Public Property FilterPanelCollapseButton As Controls.Buttons.Button
        Public Property FilterPanelExpandButton As Controls.Buttons.Button
        ''' <summary>
        ''' This label is created with a blank caption and a bold 8-point font, and this class never
        ''' writes to it again. Every validation message shown here is therefore set, and later
        ''' cleared, by other code that reads this property.
        ''' </summary>
        Public Property Filter_ValidationLabel As Controls.Labels.Label
#End Region

#Region " Screen Tabs "
        ''' <summary>
        ''' Set by an inline initialiser, so the value is in place before the constructor body runs.
        ''' The property is nullable and writable, so callers can still change or clear it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4772
        ''' <summary>
        ''' New assigns this as its last step, after the four Tab properties hold their objects, and
        ''' then gives it the key handlers from the stored configuration. If code outside the class
        ''' assigns another TabStrip here, that strip does not get UseCustomKeyHandlers, because the
        ''' call exists only in the constructor.
        ''' </summary>
        Public Property Tabs As TabStrip
#End Region

        ''' <summary>
        ''' The order of steps matters. The configuration is stored first because the tab strip at
        ''' the end uses it. The four tabs must exist before the TabStrip list is built, or the list
        ''' would hold Nothing. Each grid's columns are assigned before the grid that is given their
        ''' structure type.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            ' Keep this as the first statement, because UseCustomKeyHandlers at the end of New
            ' reads this field.
            Me._cfg = configuration

#Region " Header controls "
            ' GetFont takes the size as its first argument. The sizes are 14 here and for both
            ' Filters labels, 12 for the subtitle, 8.25 for the user line and 8 for the validation
            ' label. Every label in New passes False for both Boolean arguments, except the
            ' validation label, which passes True in the second one.
            Me.HeaderPanelTitleLabel = New Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Drawing.Color.White,
                .Caption = "Pipeline & Performance"
            }
            Me.HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Drawing.Color.Yellow
            }
            ' The caption is joined once, at construction, so a later change to the current user's
            ' name or role only shows in a new instance. VB's & treats Nothing as an empty string,
            ' so a missing role gives "Name - " rather than an exception.
            Me.HeaderPanelUserInfoLabel = New Controls.Labels.Label With {
                .Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Drawing.Color.White,
                .TextAlignment = Drawing.ContentAlignment.TopRight
            }
#End Region

#Region " Filter controls "
            ' The expanded and collapsed labels both read "Filters". Change both captions together
            ' so the panel reads the same in either state.
            Me.FilterPanelExpandedFilterLabel = New Controls.Labels.Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White
            }
            ' Same caption as the expanded label, but with the text turned vertical for the
            ' collapsed panel.
            Me.FilterPanelCollapsedFilterLabel = New Controls.Labels.Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = System.Drawing.Color.White,
                .TextOrientation = System.Windows.Forms.Orientation.Vertical
            }
            ' The two panel-state buttons are built with Height 29, matching Filter, Clear and the
            ' five export buttons. New gives them no DesignPermissionType, no security group and
            ' no Name. The export buttons, by contrast, get a Name and a security group, but also
            ' no DesignPermissionType.
            Me.FilterPanelCollapseButton = New Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
            Me.FilterPanelExpandButton = New Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
            ' In "&Filter" and "C&lear" the single & marks the access-key letter, here F and L.
            ' The export buttons below take A, P, D, X and E, so any new button on this screen
            ' needs a letter that is not already taken.
            Me.FilterPanelFilterButton = New Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
            ' Like Filter, Clear is created with only a caption and Height 29, and it gets no
            ' Name, security group or DesignPermissionType here. Any rule about when it may be
            ' pressed, or what it resets, belongs to the code that handles its events, not to this
            ' class.
            Me.FilterPanelClearButton = New Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}

            ' Only this label passes True as the second GetFont argument. Its colour is built with
            ' Color.FromArgb, while the other labels use named colours. The label is created
            ' blank, so it shows no text until other code writes a message into its Caption.
            Me.Filter_ValidationLabel = New Controls.Labels.Label With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
            }

            ' These three lines give the expanded Filters label, the collapsed Filters label and
            ' the validation label the DesignPermissionType HideScreenDesignElementsMode. Every
            ' filter input and filter label further down receives the same value. The header
            ' labels, the four panel buttons and the export buttons never get one, so a new
            ' filter-panel control should copy this line to match its neighbours.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode

#End Region

#Region " Screen Tabs "
            ' The Name strings are reused elsewhere. The default tab passed to TabStrip at the end
            ' of New is the literal "Project_PipelinePerformanceSummary", so renaming this tab
            ' means changing that string too.
            Me.Project_PipelinePerformanceSummaryTab = New Tab With {.Name = "Project_PipelinePerformanceSummary", .Caption = "P&P Summary"}
            ' Every element on this screen uses the literal security group "Pipeline And
            ' Performance", except the two "Project Details" grid buttons, which use "Projects".
            ' Because the text is repeated rather than shared, a rename must be made in every
            ' place or some controls fall under a different group.
            Me.Project_PipelinePerformanceSummaryTab.ControlPermissions.SecurityGroup = "Pipeline And Performance"

            ' Each tab's Name is the name of a list class without its List suffix, so this tab is
            ' Project_PipelinePerformance for Project_PipelinePerformanceList. A tab created
            ' without the security group line that follows it would not share the screen's group.
            ' A new tab therefore needs both statements.
            Me.Project_PipelinePerformanceTab = New Tab With {.Name = "Project_PipelinePerformance", .Caption = "P&P Breakdown"}
            Me.Project_PipelinePerformanceTab.ControlPermissions.SecurityGroup = "Pipeline And Performance"

            ' The order of these four New statements does not set the tab order. The TabStrip at
            ' the end of New receives the tabs in the order of its list, which puts this by-role
            ' summary tab third. Moving a tab means editing that list, not these lines.
            Me.Project_PipelinePerformanceByTeamRoleSummaryTab = New Tab With {.Name = "Project_PipelinePerformanceByTeamRoleSummary", .Caption = "P&P By Role Summary"}
            Me.Project_PipelinePerformanceByTeamRoleSummaryTab.ControlPermissions.SecurityGroup = "Pipeline And Performance"

            ' This is the last of the four tabs. Its Name, Project_PipelinePerformanceByTeamRole,
            ' also equals the grid name Project_PipelinePerformanceByTeamRoleGrid without the Grid
            ' suffix. The other three tabs relate to their grids in the same way.
            Me.Project_PipelinePerformanceByTeamRoleTab = New Tab With {.Name = "Project_PipelinePerformanceByTeamRole", .Caption = "P&P By Role Breakdown"}
            Me.Project_PipelinePerformanceByTeamRoleTab.ControlPermissions.SecurityGroup = "Pipeline And Performance"

#End Region
#Region " ExportProject_PipelinePerformanceChartButton "
            ' The doubled ampersand keeps a literal "&" and the single one marks the access key.
            ' So this caption reads "Export P&P Chart as PDF" with A as its key.
            Me.ExportProject_PipelinePerformanceChartButton = New Controls.Buttons.Button() With {
                .Caption = "Export P&&P Ch&art as PDF",
                .Name = "ExportProject_PipelinePerformanceChart",
                .Height = 29,
                .IsDataAction = False
            }
            ' All five export buttons follow one recipe: a caption with an access key, a Name,
            ' Height 29 and IsDataAction False. After the object is built, each one is given the
            ' screen's security group through ControlPermissions. Only this button mentions PDF.
            ' The other four mention Excel and match the four grids one for one.
            Me.ExportProject_PipelinePerformanceChartButton.ControlPermissions.SecurityGroup = "Pipeline And Performance"
#End Region
#Region " ExportProject_PipelinePerformanceSummaryButton "
            ' Reads "Export P&P Summary to Excel", with P as the access key.
            Me.ExportProject_PipelinePerformanceSummaryButton = New Controls.Buttons.Button() With {
                .Caption = "Ex&port P&&P Summary to Excel",
                .Name = "ExportProject_PipelinePerformanceSummary",
                .Height = 29,
                .IsDataAction = False
            }
            ' The Name of each Excel export is "Export" followed by a tab's Name. Here that gives
            ' ExportProject_PipelinePerformanceSummary for the Project_PipelinePerformanceSummary
            ' tab. The chart button's Name has no matching tab, so it is the one export that does
            ' not follow this pattern.
            Me.ExportProject_PipelinePerformanceSummaryButton.ControlPermissions.SecurityGroup = "Pipeline And Performance"
#End Region
#Region " ExportProject_PipelinePerformanceButton "
            ' Reads "Export P&P Breakdown to Excel", with D as the access key.
            Me.ExportProject_PipelinePerformanceButton = New Controls.Buttons.Button() With {
                .Caption = "Export P&&P Break&down to Excel",
                .Name = "ExportProject_PipelinePerformance",
                .Height = 29,
                .IsDataAction = False
            }
            ' The breakdown export is the plain Project_PipelinePerformance variant, with no
            ' Summary or ByTeamRole part in its Name. That Name matches the breakdown tab, and the
            ' breakdown grid carries the same base name.
            Me.ExportProject_PipelinePerformanceButton.ControlPermissions.SecurityGroup = "Pipeline And Performance"
#End Region
#Region " ExportProject_PipelinePerformanceByTeamRoleSummaryButton "
            ' "E&xport" takes X rather than E, because the by-role breakdown button below already
            ' uses E.
            Me.ExportProject_PipelinePerformanceByTeamRoleSummaryButton = New Controls.Buttons.Button() With {
                .Caption = "E&xport P&&P By Role Summary to Excel",
                .Name = "ExportProject_PipelinePerformanceByTeamRoleSummary",
                .Height = 29,
                .IsDataAction = False
            }
            ' The two by-role export captions differ only in "Summary" against "Breakdown", just
            ' as the two by-role tab captions do. IsDataAction is False on all five export
            ' buttons, and no other control in New sets it.
            Me.ExportProject_PipelinePerformanceByTeamRoleSummaryButton.ControlPermissions.SecurityGroup = "Pipeline And Performance"
#End Region
#Region " ExportProject_PipelinePerformanceByTeamRoleButton "
            ' Reads "Export P&P By Role Breakdown to Excel", with E as the access key.
            Me.ExportProject_PipelinePerformanceByTeamRoleButton = New Controls.Buttons.Button() With {
                .Caption = "&Export P&&P By Role Breakdown to Excel",
                .Name = "ExportProject_PipelinePerformanceByTeamRole",
                .Height = 29,
                .IsDataAction = False
            }
            ' This is the last export button. None of the five receives a DesignPermissionType,
            ' whereas every filter input and filter label does. The two sets of controls are
            ' therefore configured differently: the export buttons through a security group, and
            ' the filters through a design permission type.
            Me.ExportProject_PipelinePerformanceByTeamRoleButton.ControlPermissions.SecurityGroup = "Pipeline And Performance"
#End Region
#Region " ReportDateFilterDatePicker "
            ' This is the only filter marked IsRequired. Its label carries "*" to show that, so
            ' change the two together.
            Me.ReportDateFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {
                .Name = "ReportDateFilterDatePicker",
                .FormatString = "dd MMM yyyy",
                .IsRequired = True,
                .MinValue = CDate("01/01/1900"),
                .MaxValue = RENNONOR.SysDate?.AddDays(-1),
                .IsFilter = True,
                .Height = 23
            }
            ' The picker accepts dates from MinValue to MaxValue. "01/01/1900" reads the same
            ' whether the day or the month comes first, so CDate gives the same lower bound under
            ' any culture. MaxValue is one day before RENNONOR.SysDate and is worked out once,
            ' here, so the upper limit does not move while this instance lives. The ?. operator
            ' gives Nothing instead of throwing when SysDate is Nothing. "dd MMM yyyy" shows a
            ' two-digit day, the culture's abbreviated month name and a four-digit year.
            Me.ReportDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
#End Region
#Region " ReportDateFilterDatePicker_Label "
            ' The "*" marks the date as required, matching IsRequired on the picker.
            Me.ReportDateFilterDatePicker_Label = New Controls.Labels.Label() With {
                .IsFilterLabel = True,
                .ForeColor = Drawing.Color.White,
                .Caption = "Date: *"
            }
            ' This label and the check-box label set ForeColor to White. The four combo-box labels
            ' below leave ForeColor unset, so they show the Label control's default colour. Set
            ' the colour on a new filter label on purpose, choosing which of the two groups it
            ' should match.
            Me.ReportDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
#End Region
#Region " HasNoParentProjectFilterCheckBox "
            ' The control is named after HasNoParentProject, a field that every grid below carries
            ' in a column with no header. The label shown to the user is worded as "Exclude Child
            ' Projects?". The grids show the opposite field, HasParentProject, as "Child
            ' Project?".
            Me.HasNoParentProjectFilterCheckBox = New Controls.CheckBoxes.CheckBox() With {
                .Name = "HasNoParentProjectFilterCheckBox",
                .IsFilter = True,
                .Height = 23
            }
            ' New sets no checked state, so this filter starts in the check box's default state.
            ' Like the date picker and the four combos, it has Height 23 and IsFilter True, while
            ' the buttons on this screen use 29.
            Me.HasNoParentProjectFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
#End Region
#Region " HasNoParentProjectFilterCheckBox_Label "
            ' Every filter label sets IsFilterLabel True and ends its caption with a colon,
            ' including this one, whose colon follows its question mark. There are six filter
            ' labels in all: one for the date, one for this check box and one for each of the four
            ' combos.
            Me.HasNoParentProjectFilterCheckBox_Label = New Controls.Labels.Label() With {
                .IsFilterLabel = True,
                .ForeColor = Drawing.Color.White,
                .Caption = "Exclude Child Projects?:"
            }
            Me.HasNoParentProjectFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
#End Region
#Region " Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox "
            ' The name follows the pattern list prefix + field + "FilterComboBox". Here it matches
            ' the INHOUSEKPISTATUSID field of Project_PipelinePerformanceList. The by-role box at
            ' 233 has the same label text, "Days In House Performance:", and only the name prefix
            ' tells the two apart.
            Me.Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {
                .Name = "Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            ' The combo boxes are created empty. New gives them no items, no data source and no
            ' selected value, so their item lists come from code outside this class. Until that
            ' code runs, none of the four has anything to choose from.
            Me.Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
#End Region
#Region " Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox_Label "
            ' This label has the same caption as the by-role in-house label, and the words match
            ' the "Days In House Performance" column headers in the breakdown grids. It sets no
            ' ForeColor, unlike the date and check-box labels.
            Me.Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox_Label = New Controls.Labels.Label() With {
                .IsFilterLabel = True,
                .Caption = "Days In House Performance:"
            }
            Me.Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
#End Region
#Region " Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox "
            ' The by-role tab has three combo filters: team role, days-in-role status and
            ' days-in-house status. They match the TEAMROLEID, ROLEKPISTATUSID and
            ' INHOUSEKPISTATUSID fields of Project_PipelinePerformanceByTeamRoleList.
            Me.Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {
                .Name = "Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            ' This box's Name refers to TeamRoleID. The by-role breakdown grid carries a
            ' headerless TeamRoleID column, and the by-role summary grid is given TEAMROLEID as
            ' its field. Of the four grids, only the two by-role grids have a team role field.
            Me.Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
#End Region
#Region " Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox_Label "
            ' The caption matches the "Team Role" column header in both by-role grids. Like the
            ' other combo labels, this one sets no ForeColor.
            Me.Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox_Label = New Controls.Labels.Label() With {
                .IsFilterLabel = True,
                .Caption = "Team Role:"
            }
            Me.Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
#End Region
#Region " Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox "
            ' Of the four grids, only the by-role breakdown grid has a RoleKPIStatusID column. The
            ' summary grid uses KPISTATUSID, and the breakdown grid uses INHOUSEKPISTATUSID. This
            ' makes the box the only filter named after a role status.
            Me.Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {
                .Name = "Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            Me.Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
#End Region
#Region " Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox_Label "
            ' The caption uses the same words as the header of the RoleKPIStatusName column in the
            ' by-role breakdown grid. In the grid, the header is split over two lines with vbCrLf.
            Me.Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox_Label = New Controls.Labels.Label() With {
                .IsFilterLabel = True,
                .Caption = "Days In Role Performance:"
            }
            Me.Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
#End Region
#Region " Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox "
            ' This is the third by-role combo. Apart from its Name, it is built exactly like the
            ' breakdown tab's in-house combo, so a change to height or flags on one should be made
            ' to the other as well.
            Me.Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {
                .Name = "Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            Me.Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
#End Region
#Region " Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox_Label "
            Me.Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox_Label = New Controls.Labels.Label() With {
                .IsFilterLabel = True,
                .Caption = "Days In House Performance:"
            }
            Me.Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.HideScreenDesignElementsMode
#End Region

#Region " Project_PipelinePerformanceSummaryGrid "
            ' The six COLUMN_* columns come first, with identical settings, in all four grids, and
            ' they use fixed names rather than list fields. Only COLUMN_ERRORBUTTON has a width
            ' (21), and only it is pinned left. Keep these six the same across the grids.
            Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' All four grids use the same six name strings. Each structure has its own Shared
            ' properties, though, so the four grids hold four separate sets of GridColumn objects.
            ' A setting changed here affects only the summary grid, and the other three grids need
            ' the same edit.
            Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Pinned left with width 21, the error button column stays visible at the left edge
            ' while the grid scrolls sideways. The drill-down and Project Details button columns
            ' are pinned to the right in the same way.
            Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceSummaryGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The ID, status and HasNoParentProject columns have no header text and use
            ' PermissionType.Disabled. The columns users read use Enabled and carry a caption and
            ' the security group.
            Project_PipelinePerformanceSummaryGrid_Columns.HasNoParentProject = New Controls.Grids.GridColumn(Project_PipelinePerformanceSummaryList.Fields.HASNOPARENTPROJECT, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' KPIStatusID and TrafficLightID have no header and use PermissionType.Disabled.
            ' KPIStatusID is also the field passed to this grid's constructor, so renaming that
            ' field in the list means changing both this column and that argument.
            Project_PipelinePerformanceSummaryGrid_Columns.KPIStatusID = New Controls.Grids.GridColumn(Project_PipelinePerformanceSummaryList.Fields.KPISTATUSID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Only the summary and breakdown grids carry TrafficLightID. Neither by-role grid has
            ' such a column.
            Project_PipelinePerformanceSummaryGrid_Columns.TrafficLightID = New Controls.Grids.GridColumn(Project_PipelinePerformanceSummaryList.Fields.TRAFFICLIGHTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Text columns leave the width empty and pass a number in the eleventh position
            ' instead: 30 here, and 220 for "Project" in the breakdown grids. vbCrLf splits the
            ' header onto two lines.
            Project_PipelinePerformanceSummaryGrid_Columns.KPIStatusName = New Controls.Grids.GridColumn(Project_PipelinePerformanceSummaryList.Fields.KPISTATUSNAME, Controls.Grids.ColumnType.Text, "Days In House" & vbCrLf & "Performance", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 30, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Separator columns are 5 wide and carry no list field. The number in each name keeps
            ' separator names distinct within and across the grids.
            Project_PipelinePerformanceSummaryGrid_Columns.PostSeparator114769 = New Controls.Grids.GridColumn("PostSeparator114769", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Counts are totalled in the summary row with "n0", so 1234 shows as "1,234". The
            ' percent columns beside them have no total, since adding per-row shares does not give
            ' a share of the total.
            Project_PipelinePerformanceSummaryGrid_Columns.ProjectCount = New Controls.Grids.GridColumn(Project_PipelinePerformanceSummaryList.Fields.PROJECTCOUNT, Controls.Grids.ColumnType.Numeric, "No of" & vbCrLf & "Projects", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' "p1" multiplies by 100 and keeps one decimal, so the list must supply a fraction. In
            ' en-US, 0.125 shows "12.5%", while a stored 12.5 would show "1,250.0%".
            Project_PipelinePerformanceSummaryGrid_Columns.ProjectPercent = New Controls.Grids.GridColumn(Project_PipelinePerformanceSummaryList.Fields.PROJECTPERCENT, Controls.Grids.ColumnType.Numeric, "%", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
            ' The two separators split the summary row into three blocks: the status name, the
            ' project count with its percent, and the tax-year count with its percent. The count
            ' columns are 60 wide and the percent columns 90.
            Project_PipelinePerformanceSummaryGrid_Columns.PostSeparator114771 = New Controls.Grids.GridColumn("PostSeparator114771", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Totalled the same way as ProjectCount, and the percent column after it follows the
            ' same fraction rule.
            Project_PipelinePerformanceSummaryGrid_Columns.ProjectTaxYearCount = New Controls.Grids.GridColumn(Project_PipelinePerformanceSummaryList.Fields.PROJECTTAXYEARCOUNT, Controls.Grids.ColumnType.Numeric, "No of Project" & vbCrLf & "Tax Years", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' With "p1", 0.3333 shows as 33.3 and 1 shows as 100.0, each followed by the culture's
            ' percent sign. This grid has two percent columns, and neither is summed.
            Project_PipelinePerformanceSummaryGrid_Columns.ProjectTaxYearPercent = New Controls.Grids.GridColumn(Project_PipelinePerformanceSummaryList.Fields.PROJECTTAXYEARPERCENT, Controls.Grids.ColumnType.Numeric, "%", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
            ' Pinned right, so the drill-down button stays in view while the other columns scroll.
            ' The by-role summary grid has a member with the same property name, and the column
            ' name strings stay distinct because each embeds its grid's name.
            Project_PipelinePerformanceSummaryGrid_Columns.ViewProject_PipelinePerformanceButton = New Controls.Grids.GridColumn("PROJECT_PIPELINEPERFORMANCESUMMARYGRID_VIEWPROJECT_PIPELINEPERFORMANCEBUTTON", Controls.Grids.ColumnType.ImageButton, "P&&P Breakdown >>", 128, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.HideScreenDesignElementsMode, True, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Each grid is given one field of its own list in third position. That field is
            ' KPISTATUSID here, PROJECTID for both breakdown grids and TEAMROLEID for the by-role
            ' summary. The summary and breakdown grids pass True in the seventh position, and the
            ' two by-role grids pass False.
            Me.Project_PipelinePerformanceSummaryGrid = New Controls.Grids.Grid("Project_PipelinePerformanceSummaryGrid",
                                                                               GetType(Project_PipelinePerformanceSummaryGrid_Columns),
                                                                               Project_PipelinePerformanceSummaryList.Fields.KPISTATUSID,
                                                                               PermissionType.HideScreenDesignElementsMode,
                                                                               False, False, True, False, False, False, "Pipeline And Performance", False,
                                                                               Nothing, Nothing, Nothing, False, False
                                                                               )
#End Region
#Region " Project_PipelinePerformanceGrid "
            ' The breakdown grid starts with the same six fixed-name columns. They are separate
            ' objects from the summary grid's columns, held on this grid's own structure, so
            ' changing a setting here does not touch the other grids.
            Project_PipelinePerformanceGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' In each grid, this is the only headerless Boolean column. The visible Boolean
            ' column, Child Project?, comes later in the breakdown grids, and it is centred.
            Project_PipelinePerformanceGrid_Columns.HasNoParentProject = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.HASNOPARENTPROJECT, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' InHouseKPIStatusID is the field the breakdown's "Days In House Performance" filter
            ' at 188 is named after. It has no header here.
            Project_PipelinePerformanceGrid_Columns.InHouseKPIStatusID = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.INHOUSEKPISTATUSID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' PROJECTID is both this headerless column and the field given to the grid constructor
            ' below, so keep both naming the same list field. ProjectID appears, without a header,
            ' in both breakdown grids and in neither summary grid.
            Project_PipelinePerformanceGrid_Columns.ProjectID = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.PROJECTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceGrid_Columns.TrafficLightID = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.TRAFFICLIGHTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The eleventh-position numbers on text columns range from 220 here down to 15 for
            ' Complexity and Workflow Type, with 25 for Line of Service and Office. Numeric and
            ' Boolean columns do the opposite: they give a width of 60 or 90 and pass Nothing in
            ' the eleventh position.
            Project_PipelinePerformanceGrid_Columns.ProjectFullName = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.PROJECTFULLNAME, Controls.Grids.ColumnType.Text, "Project", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 220, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceGrid_Columns.ProjectComplexityName = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.PROJECTCOMPLEXITYNAME, Controls.Grids.ColumnType.Text, "Complexity", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 15, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceGrid_Columns.ServiceLineName = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.SERVICELINENAME, Controls.Grids.ColumnType.Text, "Line of" & vbCrLf & "Service", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 25, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceGrid_Columns.OfficeName = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.OFFICENAME, Controls.Grids.ColumnType.Text, "Office", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 25, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceGrid_Columns.WorkflowTypeName = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.WORKFLOWTYPENAME, Controls.Grids.ColumnType.Text, "Workflow" & vbCrLf & "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 15, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TaxYearCount is totalled in this grid. The same field in the by-role breakdown (363)
            ' has no total.
            Project_PipelinePerformanceGrid_Columns.TaxYearCount = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.TAXYEARCOUNT, Controls.Grids.ColumnType.Numeric, "No of" & vbCrLf & "Tax Years", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The column is centred, unlike the other columns, which align left for text and right
            ' for numbers.
            Project_PipelinePerformanceGrid_Columns.HasParentProject = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.HASPARENTPROJECT, Controls.Grids.ColumnType.Boolean, "Child" & vbCrLf & "Project?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This separator divides the descriptive project columns from the three in-house day
            ' columns. Those three columns end the row before the pinned Project Details button.
            Project_PipelinePerformanceGrid_Columns.PostSeparator114984 = New Controls.Grids.GridColumn("PostSeparator114984", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two formats round differently. The custom pattern keeps up to three decimals and
            ' drops trailing zeros: 12.3456 shows "12.346", 1234.5 shows "1,234.5" and 2 shows
            ' "2". "g3" keeps three significant digits: 12.3456 gives "12.3" and 1234.5 gives
            ' "1.23E+03".
            Project_PipelinePerformanceGrid_Columns.InHouseDays = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.INHOUSEDAYS, Controls.Grids.ColumnType.Numeric, "Days In House", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' "n0" shows the target in whole units, so 10.4 shows "10".
            Project_PipelinePerformanceGrid_Columns.InHouseKPIDays = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.INHOUSEKPIDAYS, Controls.Grids.ColumnType.Numeric, "Days In House" & vbCrLf & "KPI Target", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' This is the visible in-house status text. It uses 30 in the eleventh position, the
            ' same as the summary grid's KPIStatusName, which has the same two-line header. Its ID
            ' partner, InHouseKPIStatusID, sits without a header near the start of the row.
            Project_PipelinePerformanceGrid_Columns.InHouseKPIStatusName = New Controls.Grids.GridColumn(Project_PipelinePerformanceList.Fields.INHOUSEKPISTATUSNAME, Controls.Grids.ColumnType.Text, "Days In House" & vbCrLf & "Performance", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 30, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The security group here is "Projects", not the screen's group, so access to this
            ' button follows that group. The name string embeds the grid name, which keeps it
            ' distinct from the by-role grid's EditProjectButton at 375.
            Project_PipelinePerformanceGrid_Columns.EditProjectButton = New Controls.Grids.GridColumn("PROJECT_PIPELINEPERFORMANCEGRID_EDITPROJECTBUTTON", Controls.Grids.ColumnType.ImageButton, "Project Details >>", 134, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.HideScreenDesignElementsMode, True, False, False, False, Nothing, Nothing, Nothing, "Projects", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The key field is PROJECTID, which is also a column above without a header.
            Me.Project_PipelinePerformanceGrid = New Controls.Grids.Grid("Project_PipelinePerformanceGrid",
                                                                        GetType(Project_PipelinePerformanceGrid_Columns),
                                                                        Project_PipelinePerformanceList.Fields.PROJECTID,
                                                                        PermissionType.HideScreenDesignElementsMode,
                                                                        False, False, True, False, False, False, "Pipeline And Performance", False,
                                                                        Nothing, Nothing, Nothing, False, False
                                                                        )
#End Region
#Region " Project_PipelinePerformanceByTeamRoleSummaryGrid "
            ' This is the third copy of the six fixed-name columns. Each grid reads only its own
            ' structure, so adding or removing one of these columns means editing all four grid
            ' sections and all four structures.
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The by-role summary has no status ID column. Its rows are per team role, and
            ' TEAMROLEID is passed to the grid at 333.
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.HasNoParentProject = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.HASNOPARENTPROJECT, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TeamRoleID has no header and is Disabled, like the other ID columns. This grid has
            ' no ProjectID, TrafficLightID or status ID column, so TeamRoleID is the only ID
            ' column it carries.
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.TeamRoleID = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.TEAMROLEID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.TeamRoleName = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.TEAMROLENAME, Controls.Grids.ColumnType.Text, "Team Role", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 25, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The header reads "No of Projects" even though the field is TEAMROLECOUNT. It is
            ' totalled with "n0" like the other counts.
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.TeamRoleCount = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.TEAMROLECOUNT, Controls.Grids.ColumnType.Numeric, "No of" & vbCrLf & "Projects", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The total uses the same custom pattern as the cells, so 1234.5 shows "1,234.50". The
            ' second format, "n2", also keeps two decimals.
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.EfficiencyHours = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.EFFICIENCYHOURS, Controls.Grids.ColumnType.Numeric, "Available" & vbCrLf & "Efficiency Hours", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' Another "p1" column, so the value must be a fraction. It has no total, for the same
            ' reason as the other percent columns.
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.EfficiencyHoursPercent = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.EFFICIENCYHOURSPERCENT, Controls.Grids.ColumnType.Numeric, "Available" & vbCrLf & "Efficiency Hours (%)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
            ' This separator closes the block of role name, project count and efficiency hours,
            ' and opens the days-in-role counts. EfficiencyHoursPercent, just before it, has no
            ' total, while EfficiencyHours is summed.
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.PostSeparator115395 = New Controls.Grids.GridColumn("PostSeparator115395", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The role columns have within and exceeding counts only. The in-house group after the
            ' separator also has at-risk and not-yet-in-house counts, each totalled with "n0".
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.RoleWithinCount = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.ROLEWITHINCOUNT, Controls.Grids.ColumnType.Numeric, "Days In Role" & vbCrLf & "Within KPI", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Both role counts are summed with "n0". For example, two role rows with 8 and 4
            ' within KPI give 12 in the summary row, and rows with 3 and 0 exceeding give 3.
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.RoleExceededCount = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.ROLEEXCEEDEDCOUNT, Controls.Grids.ColumnType.Numeric, "Days In Role" & vbCrLf & "Exceeding KPI", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' This separator divides the two days-in-role counts from the four days-in-house
            ' counts.
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.PostSeparator114850 = New Controls.Grids.GridColumn("PostSeparator114850", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' All four in-house counts are summed with "n0", each in its own column. Rows holding
            ' Within values of 5 and 7 give 12 in the summary row. Nothing in this grid adds the
            ' four counts across a row.
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.InhouseWithinCount = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.INHOUSEWITHINCOUNT, Controls.Grids.ColumnType.Numeric, "Days In House" & vbCrLf & "Within KPI", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.InhouseAtRiskCount = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.INHOUSEATRISKCOUNT, Controls.Grids.ColumnType.Numeric, "Days In House" & vbCrLf & "At Risk KPI", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.InhouseExceededCount = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.INHOUSEEXCEEDEDCOUNT, Controls.Grids.ColumnType.Numeric, "Days In House" & vbCrLf & "Exceeding KPI", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Not Yet In House is the fourth in-house count, and it has no days-in-role
            ' counterpart. It is totalled with "n0" like the rest of its block.
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.NotYetInHouseCount = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleSummaryList.Fields.NOTYETINHOUSECOUNT, Controls.Grids.ColumnType.Numeric, "Not Yet" & vbCrLf & "In House", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Wider than the breakdown button column (181 against 128) to fit the longer caption.
            ' The name string embeds this grid's name, so it differs from the summary grid's
            ' column with the same property name.
            Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns.ViewProject_PipelinePerformanceButton = New Controls.Grids.GridColumn("PROJECT_PIPELINEPERFORMANCEBYTEAMROLESUMMARYGRID_VIEWPROJECT_PIPELINEPERFORMANCEBUTTON", Controls.Grids.ColumnType.ImageButton, "P&&P By Role Breakdown >>", 181, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.HideScreenDesignElementsMode, True, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Passes TEAMROLEID as its field and False in the seventh position, unlike the two
            ' project-level grids.
            Me.Project_PipelinePerformanceByTeamRoleSummaryGrid = New Controls.Grids.Grid("Project_PipelinePerformanceByTeamRoleSummaryGrid",
                                                                                         GetType(Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns),
                                                                                         Project_PipelinePerformanceByTeamRoleSummaryList.Fields.TEAMROLEID,
                                                                                         PermissionType.HideScreenDesignElementsMode,
                                                                                         False, False, False, False, False, False, "Pipeline And Performance", False,
                                                                                         Nothing, Nothing, Nothing, False, False
                                                                                         )
#End Region
#Region " Project_PipelinePerformanceByTeamRoleGrid "
            ' The by-role breakdown starts with the same six fixed-name columns as the other
            ' grids. Here they are held on this grid's own structure.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            Project_PipelinePerformanceByTeamRoleGrid_Columns.HasNoParentProject = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.HASNOPARENTPROJECT, Controls.Grids.ColumnType.Boolean, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This grid has status IDs for both role and in-house performance. They match the two
            ' status filters at 218 and 233.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.InHouseKPIStatusID = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.INHOUSEKPISTATUSID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This grid has four headerless ID columns: InHouseKPIStatusID, ProjectID,
            ' RoleKPIStatusID and TeamRoleID. It is the only grid with RoleKPIStatusID, and unlike
            ' the breakdown grid it has no TrafficLightID.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.ProjectID = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.PROJECTID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.RoleKPIStatusID = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.ROLEKPISTATUSID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.TeamRoleID = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.TEAMROLEID, Controls.Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' From Project through Child Project?, these columns repeat the breakdown grid's
            ' columns with identical headers, sizing numbers, alignment and security group. Change
            ' both grids together to keep the two breakdown tabs showing the same project details.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.ProjectFullName = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.PROJECTFULLNAME, Controls.Grids.ColumnType.Text, "Project", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 220, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.ProjectComplexityName = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.PROJECTCOMPLEXITYNAME, Controls.Grids.ColumnType.Text, "Complexity", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 15, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.ServiceLineName = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.SERVICELINENAME, Controls.Grids.ColumnType.Text, "Line of" & vbCrLf & "Service", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 25, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.OfficeName = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.OFFICENAME, Controls.Grids.ColumnType.Text, "Office", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 25, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.WorkflowTypeName = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.WORKFLOWTYPENAME, Controls.Grids.ColumnType.Text, "Workflow" & vbCrLf & "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 15, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This Boolean column is centred and 60 wide, as in the breakdown grid. The separator
            ' after it ends the project block.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.HasParentProject = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.HASPARENTPROJECT, Controls.Grids.ColumnType.Boolean, "Child" & vbCrLf & "Project?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Team Role sits between this separator and the next one, so the role name stands
            ' alone between two separators in the row.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.PostSeparator114985 = New Controls.Grids.GridColumn("PostSeparator114985", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.TeamRoleName = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.TEAMROLENAME, Controls.Grids.ColumnType.Text, "Team Role", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 25, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.PostSeparator114863 = New Controls.Grids.GridColumn("PostSeparator114863", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' TaxYearCount has no total here, although it is totalled in the breakdown grid.
            ' FormQty and the standard efficiency hours that follow are not totalled either.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.TaxYearCount = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.TAXYEARCOUNT, Controls.Grids.ColumnType.Numeric, "No of" & vbCrLf & "Tax Years", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' FormQty uses "n0" for both formats, so 2.6 shows as 3. Like TaxYearCount before it,
            ' it has no total.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.FormQty = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.FORMQTY, Controls.Grids.ColumnType.Numeric, "Form Qty", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The standard hours have no total, while the available hours on the next line are
            ' summed. Both show two decimals.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.EfficiencyHours = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.EFFICIENCYHOURS, Controls.Grids.ColumnType.Numeric, "Standard" & vbCrLf & "Efficiency Hours", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' The only hours column totalled in this grid. Its summary uses the same custom
            ' two-decimal pattern as its cells.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.ProjectEfficiencyHours = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.PROJECTEFFICIENCYHOURS, Controls.Grids.ColumnType.Numeric, "Available" & vbCrLf & "Efficiency Hours", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' This separator divides the quantity and hours columns from the days-in-role group.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.PostSeparator115412 = New Controls.Grids.GridColumn("PostSeparator115412", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Uses the same pair of formats as the in-house days columns. A value such as 1234.5
            ' shows "1,234.5" under the custom pattern and "1.23E+03" under "g3".
            Project_PipelinePerformanceByTeamRoleGrid_Columns.TeamRoleDays = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.TEAMROLEDAYS, Controls.Grids.ColumnType.Numeric, "Days In Role", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' The role target uses "n0", as the in-house target does, so fractional targets are
            ' shown rounded to whole units.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.RoleKPIDays = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.ROLEKPIDAYS, Controls.Grids.ColumnType.Numeric, "Days In Role" & vbCrLf & "KPI Target", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' This role status text pairs with the headerless RoleKPIStatusID column. It uses 30
            ' in the eleventh position, the same as the in-house status text further along.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.RoleKPIStatusName = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.ROLEKPISTATUSNAME, Controls.Grids.ColumnType.Text, "Days In Role" & vbCrLf & "Performance", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 30, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Project_PipelinePerformanceByTeamRoleGrid_Columns.PostSeparator114860 = New Controls.Grids.GridColumn("PostSeparator114860", Controls.Grids.ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This column uses the same pair of formats as the breakdown grid's InHouseDays. Under
            ' the custom pattern, 0.25 shows "0.25" and 3 shows "3". The 0 just before the decimal
            ' point in the pattern keeps a leading zero on fractions.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.InHouseDays = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.INHOUSEDAYS, Controls.Grids.ColumnType.Numeric, "Days In House", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' The in-house target again uses "n0", so a target of 7.6 shows as 8.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.InHouseKPIDays = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.INHOUSEKPIDAYS, Controls.Grids.ColumnType.Numeric, "Days In House" & vbCrLf & "KPI Target", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' This property is spelled InhouseKPIStatusName, while the breakdown structure's is
            ' InHouseKPIStatusName. VB identifiers are not case-sensitive, so both spellings name
            ' the same member within each structure. The field, however, comes from
            ' Project_PipelinePerformanceByTeamRoleList.Fields, not from the breakdown list.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.InhouseKPIStatusName = New Controls.Grids.GridColumn(Project_PipelinePerformanceByTeamRoleList.Fields.INHOUSEKPISTATUSNAME, Controls.Grids.ColumnType.Text, "Days In House" & vbCrLf & "Performance", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, 30, Nothing, Nothing, "Pipeline And Performance", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' As in the breakdown grid, this button belongs to the "Projects" security group
            ' rather than the screen's.
            Project_PipelinePerformanceByTeamRoleGrid_Columns.EditProjectButton = New Controls.Grids.GridColumn("PROJECT_PIPELINEPERFORMANCEBYTEAMROLEGRID_EDITPROJECTBUTTON", Controls.Grids.ColumnType.ImageButton, "Project Details >>", 134, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.HideScreenDesignElementsMode, True, False, False, False, Nothing, Nothing, Nothing, "Projects", Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Keyed by PROJECTID, although the grid also carries TEAMROLEID.
            Me.Project_PipelinePerformanceByTeamRoleGrid = New Controls.Grids.Grid("Project_PipelinePerformanceByTeamRoleGrid",
                                                                                  GetType(Project_PipelinePerformanceByTeamRoleGrid_Columns),
                                                                                  Project_PipelinePerformanceByTeamRoleList.Fields.PROJECTID,
                                                                                  PermissionType.HideScreenDesignElementsMode,
                                                                                  False, False, False, False, False, False, "Pipeline And Performance", False,
                                                                                  Nothing, Nothing, Nothing, False, False
                                                                                  )
#End Region

#Region " Screen Tabs "
            ' The list order sets the order in which the tabs are given to the strip. The second
            ' argument names the Summary tab by its Name string from 93, so keep the two strings
            ' identical.
            Me.Tabs = New TabStrip(New List(Of Tab)({Project_PipelinePerformanceSummaryTab, Project_PipelinePerformanceTab, Project_PipelinePerformanceByTeamRoleSummaryTab, Project_PipelinePerformanceByTeamRoleTab}), "Project_PipelinePerformanceSummary")
            ' Depends on _cfg, assigned as the first statement of New.
            Me.Tabs.UseCustomKeyHandlers(Me._cfg)
#End Region
        End Sub

#Region " Screen Tabs "
        ''' <summary>
        ''' The four tabs are public, writable properties. The TabStrip list is built from the
        ''' objects these properties held when New ran, so replacing a tab here later leaves the
        ''' strip holding the original Tab.
        ''' </summary>
        Public Property Project_PipelinePerformanceSummaryTab As Tab
        Public Property Project_PipelinePerformanceTab As Tab
        Public Property Project_PipelinePerformanceByTeamRoleSummaryTab As Tab
        Public Property Project_PipelinePerformanceByTeamRoleTab As Tab
#End Region
#Region " Buttons "
        ''' <summary>
        ''' The export buttons are exposed here only. This class attaches no export behaviour to
        ''' them, so the code that reads these properties supplies whatever each button does when
        ''' pressed.
        ''' </summary>
        Public Property ExportProject_PipelinePerformanceChartButton As Controls.Buttons.Button
        Public Property ExportProject_PipelinePerformanceSummaryButton As Controls.Buttons.Button
        Public Property ExportProject_PipelinePerformanceButton As Controls.Buttons.Button
        Public Property ExportProject_PipelinePerformanceByTeamRoleSummaryButton As Controls.Buttons.Button
        Public Property ExportProject_PipelinePerformanceByTeamRoleButton As Controls.Buttons.Button
#End Region
#Region " Filters  "
#Region " Filters (Date Pickers) "
        ''' <summary>
        ''' Like every control property here, this one can be read and written. A picker assigned
        ''' later does not get IsRequired, IsFilter or the date limits, because those are set only
        ''' in New.
        ''' </summary>
        Public Property ReportDateFilterDatePicker As Controls.DateTimePickers.DatePicker
        Public Property ReportDateFilterDatePicker_Label As Controls.Labels.Label
#End Region
#Region " Filters (Check Boxes) "
        ''' <summary>
        ''' The check box and its label are separate controls, and nothing in this class links them.
        ''' Renaming or replacing one does not affect the other.
        ''' </summary>
        Public Property HasNoParentProjectFilterCheckBox As Controls.CheckBoxes.CheckBox
        Public Property HasNoParentProjectFilterCheckBox_Label As Controls.Labels.Label
#End Region
#Region " Filters (Combo Boxes) "
        ''' <summary>
        ''' Each combo property has a partner with the same name plus _Label. Each combo's Name
        ''' string equals its property name exactly, so a property rename needs the Name string
        ''' changed as well to keep the two equal.
        ''' </summary>
        Public Property Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property Project_PipelinePerformance_InHouseKPIStatusIDFilterComboBox_Label As Controls.Labels.Label
        ''' <summary>
        ''' The three by-role combos share the Project_PipelinePerformanceByTeamRole_ prefix. Only
        ''' the in-house one has a twin on the breakdown tab.
        ''' </summary>
        Public Property Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox_Label As Controls.Labels.Label
        Public Property Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox_Label As Controls.Labels.Label
        Public Property Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox As Controls.ComboBoxes.ComboBox
        Public Property Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox_Label As Controls.Labels.Label
#End Region
#End Region
#Region " Grids "
        ''' <summary>
        ''' New builds each grid straight after filling its column structure's Shared properties,
        ''' and passes the structure to the grid by GetType. Assigning a different Grid to one of
        ''' these properties later does not rebuild or reassign those columns.
        ''' </summary>
        Public Property Project_PipelinePerformanceSummaryGrid As Controls.Grids.Grid
        Public Property Project_PipelinePerformanceGrid As Controls.Grids.Grid
        Public Property Project_PipelinePerformanceByTeamRoleSummaryGrid As Controls.Grids.Grid
        Public Property Project_PipelinePerformanceByTeamRoleGrid As Controls.Grids.Grid
#End Region

#Region " Grid Columns "
        ''' <summary>
        ''' These structures hold only Shared properties. Each grid receives a structure's type
        ''' through GetType, and the columns reach the grid through those Shared properties. Because
        ''' they are Shared, constructing another Fields replaces the column objects for every
        ''' instance.
        ''' </summary>
        Friend Structure Project_PipelinePerformanceSummaryGrid_Columns
            ''' <summary>
            ''' This structure is Friend, so code outside this assembly cannot name these columns.
            ''' Its Shared properties stay Nothing until the first Fields constructor assigns them,
            ''' and each later constructor overwrites them.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn

            ''' <summary>
            ''' These properties are declared in the same order as their assignments in New. Keep
            ''' both lists in that order when adding a column so the two can be checked against each
            ''' other line by line.
            ''' </summary>
            Public Shared Property HasNoParentProject As Controls.Grids.GridColumn
            Public Shared Property KPIStatusID As Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As Controls.Grids.GridColumn
            Public Shared Property KPIStatusName As Controls.Grids.GridColumn
            Public Shared Property PostSeparator114769 As Controls.Grids.GridColumn
            Public Shared Property ProjectCount As Controls.Grids.GridColumn
            Public Shared Property ProjectPercent As Controls.Grids.GridColumn
            Public Shared Property PostSeparator114771 As Controls.Grids.GridColumn
            Public Shared Property ProjectTaxYearCount As Controls.Grids.GridColumn
            Public Shared Property ProjectTaxYearPercent As Controls.Grids.GridColumn
            Public Shared Property ViewProject_PipelinePerformanceButton As Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' A new column has two parts: a Shared property here, and an assignment before the Grid is
        ''' built in the constructor. A property with no assignment stays Nothing.
        ''' </summary>
        Friend Structure Project_PipelinePerformanceGrid_Columns
            ''' <summary>
            ''' New fills these Shared properties just before it builds the breakdown grid. Any
            ''' property left unassigned there reaches the grid as Nothing.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn

            Public Shared Property HasNoParentProject As Controls.Grids.GridColumn
            Public Shared Property InHouseKPIStatusID As Controls.Grids.GridColumn
            Public Shared Property ProjectID As Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As Controls.Grids.GridColumn
            Public Shared Property ProjectFullName As Controls.Grids.GridColumn
            Public Shared Property ProjectComplexityName As Controls.Grids.GridColumn
            Public Shared Property ServiceLineName As Controls.Grids.GridColumn
            Public Shared Property OfficeName As Controls.Grids.GridColumn
            Public Shared Property WorkflowTypeName As Controls.Grids.GridColumn
            Public Shared Property TaxYearCount As Controls.Grids.GridColumn
            Public Shared Property HasParentProject As Controls.Grids.GridColumn
            Public Shared Property PostSeparator114984 As Controls.Grids.GridColumn
            Public Shared Property InHouseDays As Controls.Grids.GridColumn
            Public Shared Property InHouseKPIDays As Controls.Grids.GridColumn
            Public Shared Property InHouseKPIStatusName As Controls.Grids.GridColumn
            Public Shared Property EditProjectButton As Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' Both summary structures declare ViewProject_PipelinePerformanceButton. Only the name
        ''' strings passed at 266 and 331 tell the two columns apart.
        ''' </summary>
        Friend Structure Project_PipelinePerformanceByTeamRoleSummaryGrid_Columns
            ''' <summary>
            ''' Every member here is Shared and is set in New before the by-role summary grid is
            ''' built. Reading any of them before the first Fields is constructed gives Nothing.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn

            Public Shared Property HasNoParentProject As Controls.Grids.GridColumn
            Public Shared Property TeamRoleID As Controls.Grids.GridColumn
            Public Shared Property TeamRoleName As Controls.Grids.GridColumn
            Public Shared Property TeamRoleCount As Controls.Grids.GridColumn
            Public Shared Property EfficiencyHours As Controls.Grids.GridColumn
            Public Shared Property EfficiencyHoursPercent As Controls.Grids.GridColumn
            Public Shared Property PostSeparator115395 As Controls.Grids.GridColumn
            Public Shared Property RoleWithinCount As Controls.Grids.GridColumn
            Public Shared Property RoleExceededCount As Controls.Grids.GridColumn
            Public Shared Property PostSeparator114850 As Controls.Grids.GridColumn
            Public Shared Property InhouseWithinCount As Controls.Grids.GridColumn
            Public Shared Property InhouseAtRiskCount As Controls.Grids.GridColumn
            Public Shared Property InhouseExceededCount As Controls.Grids.GridColumn
            Public Shared Property NotYetInHouseCount As Controls.Grids.GridColumn
            Public Shared Property ViewProject_PipelinePerformanceButton As Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' This is the largest set of columns. It holds the project details, the team role, the
        ''' quantities and hours, and then the role and in-house day groups, with a separator
        ''' between each group.
        ''' </summary>
        Friend Structure Project_PipelinePerformanceByTeamRoleGrid_Columns
            ''' <summary>
            ''' New fills this structure last, immediately before it builds the by-role breakdown
            ''' grid and the TabStrip.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn

            Public Shared Property HasNoParentProject As Controls.Grids.GridColumn
            Public Shared Property InHouseKPIStatusID As Controls.Grids.GridColumn
            Public Shared Property ProjectID As Controls.Grids.GridColumn
            Public Shared Property RoleKPIStatusID As Controls.Grids.GridColumn
            Public Shared Property TeamRoleID As Controls.Grids.GridColumn
            Public Shared Property ProjectFullName As Controls.Grids.GridColumn
            Public Shared Property ProjectComplexityName As Controls.Grids.GridColumn
            Public Shared Property ServiceLineName As Controls.Grids.GridColumn
            Public Shared Property OfficeName As Controls.Grids.GridColumn
            Public Shared Property WorkflowTypeName As Controls.Grids.GridColumn
            Public Shared Property HasParentProject As Controls.Grids.GridColumn
            Public Shared Property PostSeparator114985 As Controls.Grids.GridColumn
            Public Shared Property TeamRoleName As Controls.Grids.GridColumn
            Public Shared Property PostSeparator114863 As Controls.Grids.GridColumn
            Public Shared Property TaxYearCount As Controls.Grids.GridColumn
            Public Shared Property FormQty As Controls.Grids.GridColumn
            Public Shared Property EfficiencyHours As Controls.Grids.GridColumn
            Public Shared Property ProjectEfficiencyHours As Controls.Grids.GridColumn
            Public Shared Property PostSeparator115412 As Controls.Grids.GridColumn
            ''' <summary>
            ''' TeamRoleDays, RoleKPIDays and RoleKPIStatusName form the days-in-role group,
            ''' declared between two separators. The in-house trio of days, target and status name
            ''' that follows has the same shape.
            ''' </summary>
            Public Shared Property TeamRoleDays As Controls.Grids.GridColumn
            Public Shared Property RoleKPIDays As Controls.Grids.GridColumn
            Public Shared Property RoleKPIStatusName As Controls.Grids.GridColumn
            Public Shared Property PostSeparator114860 As Controls.Grids.GridColumn
            Public Shared Property InHouseDays As Controls.Grids.GridColumn
            Public Shared Property InHouseKPIDays As Controls.Grids.GridColumn
            Public Shared Property InhouseKPIStatusName As Controls.Grids.GridColumn
            ''' <summary>
            ''' This is the last property of the last structure. Its assignment in New is the final
            ''' column assignment before the by-role breakdown grid is created.
            ''' </summary>
            Public Shared Property EditProjectButton As Controls.Grids.GridColumn
        End Structure
#End Region

    End Class
End Namespace
