' Builds the full control set for a list screen: header labels, a collapsible filter panel with
' its buttons, filter combo boxes and a client selector (each with a caption label), an export
' button, and one tab that holds a grid. The constructor creates every control and sets its
' permission type or security group. It then defines each grid column in a shared property of the
' nested Grid_Columns structure, builds the Grid from that structure's type, and finally wraps the
' single tab in a TabStrip. Order matters in three places: the columns are assigned before the
' Grid is built, HasLegacyProject is assigned before the button column that refers to it, and _cfg
' is stored before the tab strip's key handlers use it. Grid_Columns is shared state, so each new
' Fields instance replaces the column objects left by any earlier instance.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Layout
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Windows
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports System.ComponentModel
Imports System.Drawing
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

'*******************************************************************************
' TYPE:     Winform Control Interface
'*******************************************************************************

Namespace Project_Fileholder.List

    '*******************************************************************************
    ''' <summary> 
    ''' The Control Fields 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    '*******************************************************************************
    Public Class Fields
        Implements IFields

#Region " Fields "

        ''' <summary>
        ''' Configuration handed to the constructor; it is stored first and, in this class, read
        ''' only when custom key handlers are attached to the tab strip.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Label Fields "

        ''' <summary>
        ''' The three header labels are the only members bound to IFields through Implements
        ''' clauses; every other property here is a plain public member of this class.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        Public Property FilterPanelClearButton As Button

        Public Property FilterPanelFilterButton As Button

        Public Property FilterPanelExpandedFilterLabel As Label

        Public Property FilterPanelCollapsedFilterLabel As Label

        Public Property FilterPanelCollapseButton As Button

        Public Property FilterPanelExpandButton As Button

        ''' <summary>
        ''' Created with an empty caption, so it shows no text until other code assigns one.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

#End Region

#Region " Control Fields "

        ''' <summary>
        ''' The initializer runs before the constructor body, so every new instance starts with 4750
        ''' unless a caller changes it afterwards.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4750

#Region " Form Structure Controls "

        ''' <summary>
        ''' Built at the end of the constructor and holds one tab, GridTab.
        ''' </summary>
        Public Property Tabs As TabStrip

        Public Property GridTab As Tab

#End Region

        Public Property ExportReportButton As Button

        Public Property AssignedToUIDFilterComboBox As ComboBox

        Public Property AssignedToUIDFilterComboBox_Label As Label

        Public Property ClientIDFilterSelector As NonMaskedTextBox

        ''' <summary>
        ''' A nullable value rather than a control; the constructor never assigns it, so it stays
        ''' Nothing until other code sets it.
        ''' </summary>
        Public Property ClientID As Integer?

        Public Property ClientIDFilterSelector_Button As Button

        Public Property ClientIDFilterSelector_Label As Label

        Public Property FilterWorkflowStatusIDFilterComboBox As ComboBox

        Public Property FilterWorkflowStatusIDFilterComboBox_Label As Label

        Public Property TaxAuthorityIDFilterComboBox As ComboBox

        Public Property TaxAuthorityIDFilterComboBox_Label As Label

        Public Property ProjectTypeIDFilterComboBox As ComboBox

        Public Property ProjectTypeIDFilterComboBox_Label As Label

        Public Property ProjectStatusIDFilterComboBox As ComboBox

        Public Property ProjectStatusIDFilterComboBox_Label As Label

        ''' <summary>
        ''' Built only after every Grid_Columns property has been assigned; the Grid receives the
        ''' structure's type rather than a column list.
        ''' </summary>
        Public Property Grid As Grid

#End Region

#End Region

        '*******************************************************************************
        ''' <summary> 
        ''' Creates the controls and sets the control permissions 
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        '*******************************************************************************
        Public Sub New(configuration As Configuration)

            ' Stored before any other step so that it is already set when
            ' Tabs.UseCustomKeyHandlers reads it at the end of the constructor.
            _cfg = configuration

            ' Each header and filter label gets its font from StyleHelper.GetFont, called with a
            ' point size and two flags; only the validation label passes True for the first flag.
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "To Do List"}

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow}

            ' The caption is built once at construction from the current user's display name and
            ' role, joined by " - ". It is not refreshed later, and WFSV.CurrentUser must already
            ' be set, because reading a member through Nothing would throw.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White}

            ' Uses the same caption and font as the expanded label but sets TextOrientation to
            ' Vertical.
            FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical}

            ' Collapse and expand buttons form a pair with opposite arrow captions and the same
            ' height of 29 as the other panel buttons.
            FilterPanelCollapseButton = New Button With {
                .Caption = "<<",
                .Height = 29}

            FilterPanelExpandButton = New Button With {
                .Caption = ">>",
                .Height = 29}

            FilterPanelFilterButton = New Button With {
                .Caption = "&Filter",
                .Height = 29}

            FilterPanelClearButton = New Button With {
                .Caption = "C&lear",
                .Height = 29}

            ' The three-argument Color.FromArgb overload takes red, green and blue and makes the
            ' color fully opaque.
            Filter_ValidationLabel = New Label With {
                 .Caption = "",
                 .Font = StyleHelper.GetFont(8, True, False),
                 .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Of the controls created so far, only these three labels get a design permission type
            ' here; the header labels and the four panel buttons keep whatever the library gives
            ' them by default.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.View
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.View
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.View

#Region " Tabs "

            ' The tab's Name "Grid" is the same string that is passed as the second argument to
            ' the TabStrip constructor, so the two must be renamed together.
            GridTab = New Tab With {
                .Name = "Grid",
                .Caption = "To Do List"}
            GridTab.ControlPermissions.SecurityGroup = "Projects"

#End Region

            ' The export button is the only control here with IsDataAction set, and it is set to
            ' False; it shares the "Projects" security group with the tab and the grid.
            ExportReportButton = New Button With {
                .Caption = "E&xport to Excel",
                .Name = "ExportReport",
                .Height = 29,
                .IsDataAction = False
            }

            ExportReportButton.ControlPermissions.SecurityGroup = "Projects"

            ' This is the only filter created with IsRequired = True, and its label caption ends
            ' in an asterisk to match.
            AssignedToUIDFilterComboBox = New ComboBox With {
                .Name = "AssignedToUIDFilterComboBox",
                .IsRequired = True,
                .IsFilter = True,
                .Height = 23
            }
            AssignedToUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View

            AssignedToUIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "File Holder: *"
            }
            AssignedToUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View

            ' The client selector is a text box, not a combo box, and both it and its label get
            ' PermissionType.ReadOnly, while every combo box filter and its label get View.
            ClientIDFilterSelector = New NonMaskedTextBox With {
                .Name = "ClientIDFilterSelector",
                .IsFilter = True,
                .Height = 23
            }
            ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ClientIDFilterSelector_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Client:"
            }
            ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The selector's button is given only a caption, with no name, height or permission
            ' setting, unlike the other buttons in this constructor.
            ClientIDFilterSelector_Button = New Button With {
                .Caption = ">>"
            }

            FilterWorkflowStatusIDFilterComboBox = New ComboBox With {
                .Name = "FilterWorkflowStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            FilterWorkflowStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View

            FilterWorkflowStatusIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Current Status:"
            }
            FilterWorkflowStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View

            TaxAuthorityIDFilterComboBox = New ComboBox With {
                .Name = "TaxAuthorityIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            TaxAuthorityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View

            TaxAuthorityIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Tax Authority:"
            }
            TaxAuthorityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View

            ProjectTypeIDFilterComboBox = New ComboBox With {
                .Name = "ProjectTypeIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            ProjectTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View

            ProjectTypeIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "Project Type:"
            }
            ProjectTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View

            ProjectStatusIDFilterComboBox = New ComboBox With {
                .Name = "ProjectStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            ProjectStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.View

            ProjectStatusIDFilterComboBox_Label = New Label With {
                .IsFilterLabel = True,
                .ForeColor = Color.White,
                .Caption = "KPI Status:"
            }
            ProjectStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.View

#Region " Grid Columns "

            ' These six columns are named by literal strings, typed as Text and marked Hidden.
            ' They have no caption and no security group, so they carry per-row values without
            ' being shown.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Differs from the other five hidden columns by a 21 in the fourth argument and by
            ' being pinned to the left, even though it is also Hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The hidden ID columns take their names from the Project_FileholderList field
            ' constants, so renaming a data field only needs the DAL constant changed. ProjectID
            ' uses the same constant that is passed to the Grid as its third argument.
            Grid_Columns.AssignedToUID = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.ASSIGNEDTOUID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientID = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterWorkflowStatusID = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.FILTERWORKFLOWSTATUSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HasLegacyProject = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.HASLEGACYPROJECT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LegacyProjectID = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.LEGACYPROJECTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProjectID = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.PROJECTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProjectStatusID = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.PROJECTSTATUSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProjectTypeID = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.PROJECTTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxAuthorityID = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.TAXAUTHORITYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The first three visible columns are pinned to the left, ReadOnly and in the
            ' "Projects" group. Among the visible columns, those with a number in the eleventh
            ' argument (16, 127, 25 and so on) have Nothing in the fourth, and the reverse also
            ' holds.
            Grid_Columns.ClientRef = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.CLIENTREF, ColumnType.Text, "Client ID", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 16, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientName = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 127, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OfficeName = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.OFFICENAME, ColumnType.Text, "Office", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This five-unit separator is the last left-pinned column, closing the pinned group;
            ' its name is a literal string, so the number in it only has to be unique among the
            ' columns.
            Grid_Columns.PostSeparator113854 = New GridColumn("PostSeparator113854", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Captions built with vbCrLf put a line break between their two words.
            Grid_Columns.AssignedToWorkflowStatusName = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.ASSIGNEDTOWORKFLOWSTATUSNAME, ColumnType.Text, "Current" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TaxYearText = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.TAXYEARTEXT, ColumnType.Text, "Tax" & vbCrLf & "Year", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 11, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProjectTypeCode = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.PROJECTTYPECODE, ColumnType.Text, "Project" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProjectName = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.PROJECTNAME, ColumnType.Text, "Project" & vbCrLf & "Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' "n0" is the .NET standard numeric format with group separators and no decimals, so
            ' under an en-US culture a value of 1234.6 shows as "1,235". The numeric columns are
            ' right-aligned.
            Grid_Columns.ChildProjectCount = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.CHILDPROJECTCOUNT, ColumnType.Numeric, "Child" & vbCrLf & "Projects", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.FormQty = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.FORMQTY, ColumnType.Numeric, "Form" & vbCrLf & "Qty", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            Grid_Columns.ProjectComplexityName = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.PROJECTCOMPLEXITYNAME, ColumnType.Text, "Complexity", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A CheckBox column centred in a fixed 60-unit slot; the hidden HasLegacyProject
            ' column uses the same CheckBox type.
            Grid_Columns.IsUrgent = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.ISURGENT, ColumnType.CheckBox, "Urgent?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The column type is Text but it carries the custom date pattern "dd MMM yyyy", which
            ' gives a two-digit day, an abbreviated month name and a four-digit year.
            Grid_Columns.CompositeDueDate = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.COMPOSITEDUEDATE, ColumnType.Text, "Due Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            ' The matching separator on the right-hand side starts the right-pinned group; every
            ' column after it is pinned to the right.
            Grid_Columns.PreSeparator114740 = New GridColumn("PreSeparator114740", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The custom pattern "#####,###,###,###,##0.###" adds group separators and keeps up to
            ' three decimals, so 12345.6789 becomes "12,345.679". "g3" keeps three significant
            ' digits, so the same value becomes "1.23E+04".
            Grid_Columns.TeamRoleDays = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.TEAMROLEDAYS, ColumnType.Numeric, "DIR", 90, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            Grid_Columns.ProjectStatusName = New GridColumn(TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.PROJECTSTATUSNAME, ColumnType.Text, "KPI Status", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column in the "Legacy Projects" security group. Its last argument is the
            ' HasLegacyProject column object, which every other column leaves as Nothing.
            Grid_Columns.EditLegacyProjectButton = New GridColumn("GRID_EDITLEGACYPROJECTBUTTON", ColumnType.Button, "Legacy >>", 75, PinnedColumnPosition.Right, PermissionType.View, False, False, False, False, Nothing, Nothing, Nothing, "Legacy Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.HasLegacyProject)
            ' The last column in the right-pinned group. It differs from every other column by
            ' True in the seventh argument, so changing that flag affects this column alone.
            Grid_Columns.EditProjectButton = New GridColumn("GRID_EDITPROJECTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.View, True, False, False, False, Nothing, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

#End Region

            ' The grid is named "Grid", is keyed by the PROJECTID field constant, has View
            ' permission and is placed in the "Projects" security group. It gets its columns
            ' through GetType(Grid_Columns), so the shared properties above must be filled before
            ' this call.
            Grid = New Grid("Grid",
                            GetType(Grid_Columns),
                            TELRAREL.Common.DAL.Silos.Project_FileholderList.Fields.PROJECTID,
                            PermissionType.View,
                            False,
                            False,
                            True,
                            False,
                            False,
                            False,
                            "Projects",
                            False,
                            Nothing,
                            Nothing,
                            Nothing,
                            False,
                            False)

            ' The tab list holds GridTab alone, and the second argument repeats its Name, "Grid".
            Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab) From {GridTab}, "Grid")

            ' Hands the stored configuration to the tab strip for its key handling, which is why
            ' _cfg is assigned at the start of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

#Region " Grid Columns "

        ''' <summary>
        ''' Holds one shared GridColumn property for each column, declared in the same order as the
        ''' constructor assigns them. Because the properties are Shared, they belong to the type
        ''' rather than to a Fields instance, and each construction overwrites them.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' The six COLUMN_ properties are the hidden plumbing columns named by literal strings
            ''' rather than by DAL field constants.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn

            Public Shared Property COLUMN_HASCHANGED As GridColumn

            Public Shared Property COLUMN_ISDELETED As GridColumn

            Public Shared Property COLUMN_ERRORFLAG As GridColumn

            Public Shared Property COLUMN_ERRORBUTTON As GridColumn

            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' AssignedToUID through TrafficLightID are hidden numeric or checkbox columns whose
            ''' values reach the grid rows but are never displayed.
            ''' </summary>
            Public Shared Property AssignedToUID As GridColumn

            Public Shared Property ClientID As GridColumn

            Public Shared Property FilterWorkflowStatusID As GridColumn

            Public Shared Property HasLegacyProject As GridColumn

            Public Shared Property LegacyProjectID As GridColumn

            Public Shared Property ProjectID As GridColumn

            Public Shared Property ProjectStatusID As GridColumn

            Public Shared Property ProjectTypeID As GridColumn

            Public Shared Property TaxAuthorityID As GridColumn

            Public Shared Property TrafficLightID As GridColumn

            Public Shared Property ClientRef As GridColumn

            Public Shared Property ClientName As GridColumn

            Public Shared Property OfficeName As GridColumn

            ''' <summary>
            ''' The separator names end in digits only to keep them unique; each separator marks one
            ''' edge of a pinned group.
            ''' </summary>
            Public Shared Property PostSeparator113854 As GridColumn

            Public Shared Property AssignedToWorkflowStatusName As GridColumn

            Public Shared Property TaxYearText As GridColumn

            Public Shared Property ProjectTypeCode As GridColumn

            Public Shared Property ProjectName As GridColumn

            Public Shared Property ChildProjectCount As GridColumn

            Public Shared Property FormQty As GridColumn

            Public Shared Property ProjectComplexityName As GridColumn

            Public Shared Property IsUrgent As GridColumn

            Public Shared Property CompositeDueDate As GridColumn

            Public Shared Property PreSeparator114740 As GridColumn

            Public Shared Property TeamRoleDays As GridColumn

            Public Shared Property ProjectStatusName As GridColumn

            ''' <summary>
            ''' Refers to HasLegacyProject through its column argument, so the two properties must
            ''' stay in step if either is renamed.
            ''' </summary>
            Public Shared Property EditLegacyProjectButton As GridColumn

            ''' <summary>
            ''' The right-most pinned column, created with the single "&gt;&gt;" caption and a width
            ''' value of 29.
            ''' </summary>
            Public Shared Property EditProjectButton As GridColumn

        End Structure

#End Region

    End Class

End Namespace
