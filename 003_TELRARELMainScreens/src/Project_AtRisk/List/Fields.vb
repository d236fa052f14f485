' Builds the controls and grid column definitions for a list screen of at-risk projects: three
' header labels, a collapsible filter panel with its buttons and validation label, four filter
' inputs with their captions, and a single tab holding the grid. All of the setup happens in the
' constructor. It styles each control and sets its permission type, then fills the shared
' Grid_Columns properties, and only after that creates the Grid from that structure's type and
' wraps the tab in a TabStrip. The stored configuration is used once, to install the tab strip's
' key handlers. Because the column definitions are Shared, each new instance replaces them for
' every existing instance.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos

Namespace Project_AtRisk.List

Public Class Fields
	Implements IFields

	''' <summary>
	''' Kept only so the constructor can hand it to Tabs.UseCustomKeyHandlers as its final step;
	''' nothing else in this class reads it.
	''' </summary>
	Private ReadOnly _cfg As Configuration

#Region " Segments "

	''' <summary>
	''' These three header labels are the only members exposed through IFields; the filter, tab and
	''' grid members are reachable only through this concrete class.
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
	Public Property Filter_ValidationLabel As Label

	''' <summary>
	''' Initialised here rather than in the constructor, so it already holds its value before any
	''' constructor code runs; being nullable, callers may set it to Nothing.
	''' </summary>
	Public Property AppScreenID As Integer? = 4743

#End Region

	Public Property Tabs As TabStrip
	Public Property GridTab As Tab

#Region " Grid "

	Public Property AssignedToUIDFilterComboBox As ComboBox
	Public Property AssignedToUIDFilterComboBox_Label As Label
	Public Property ClientIDFilterSelector As NonMaskedTextBox
	''' <summary>
	''' Nullable and never assigned in this class, so it stays Nothing until outside code sets it;
	''' it is separate from the text shown in ClientIDFilterSelector.
	''' </summary>
	Public Property ClientID As Integer?
	Public Property ClientIDFilterSelector_Button As Button
	Public Property ClientIDFilterSelector_Label As Label
	Public Property TaxAuthorityIDFilterComboBox As ComboBox
	Public Property TaxAuthorityIDFilterComboBox_Label As Label
	Public Property ProjectTypeIDFilterComboBox As ComboBox
	Public Property ProjectTypeIDFilterComboBox_Label As Label

	Public Property Grid As Grid

#End Region

	Public Sub New(ByVal configuration As Configuration)

		_cfg = configuration

		' The title caption is the same literal used for the grid tab, the security group and the
		' column groups below; editing one copy leaves the others unchanged.
		HeaderPanelTitleLabel = New Label() With {
			.Font = StyleHelper.GetFont(14, False, False),
			.ForeColor = Color.White,
			.Caption = "Projects At Risk"
		}

		' Only font and colour are set, so the subtitle starts with whatever caption the Label
		' class defaults to.
		HeaderPanelSubTitleLabel = New Label() With {
			.Font = StyleHelper.GetFont(12, False, False),
			.ForeColor = Color.Yellow
		}

		' The caption is read from the current user once, at construction, so later changes to
		' WFSV.CurrentUser are not reflected; if CurrentUser is Nothing, this line throws a
		' NullReferenceException and the whole screen fails to build.
		HeaderPanelUserInfoLabel = New Label() With {
			.Caption = $"{RalnoRo.WinForms.Settings.WFSV.CurrentUser.DisplayName} - {RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRole}",
			.AutoSize = False,
			.Font = StyleHelper.GetFont(8.25, False, False),
			.ForeColor = System.Drawing.Color.White,
			.TextAlignment = ContentAlignment.TopRight
		}

		FilterPanelExpandedFilterLabel = New Label() With {
			.Caption = "Filters",
			.Font = StyleHelper.GetFont(14, False, False),
			.ForeColor = Color.White
		}

		' Same caption and font as the expanded label, but drawn with vertical text orientation;
		' the two labels are separate instances, so a caption change must be made in both.
		FilterPanelCollapsedFilterLabel = New Label() With {
			.Caption = "Filters",
			.Font = StyleHelper.GetFont(14, False, False),
			.ForeColor = Color.White,
			.TextOrientation = System.Windows.Forms.Orientation.Vertical
		}

		' The collapse and expand buttons share a height of 29, which matches the Filter and Clear
		' buttons below.
		FilterPanelCollapseButton = New Button() With {
			.Caption = "<<",
			.Height = 29
		}

		FilterPanelExpandButton = New Button() With {
			.Caption = ">>",
			.Height = 29
		}

		' The ampersands follow the WinForms mnemonic convention and mark F and L as the access
		' letters, so those letters should stay unique among the screen's captions.
		FilterPanelFilterButton = New Button() With {
			.Caption = "&Filter",
			.Height = 29
		}

		FilterPanelClearButton = New Button() With {
			.Caption = "C&lear",
			.Height = 29
		}

		' Starts with an empty caption; its bold 8-point font uses an RGB colour of 255, 247, 91,
		' which sets it apart from the white filter captions.
		Filter_ValidationLabel = New Label() With {
			.Caption = "",
			.Font = StyleHelper.GetFont(8, True, False),
			.ForeColor = Color.FromArgb(255, 247, 91)
		}

		' The permission type is set after construction rather than inside the initializers
		' because it is a property of the nested ControlPermissions object, not of the label
		' itself.
		FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AuthenticatedUser
		FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.AuthenticatedUser
		Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.AuthenticatedUser

		GridTab = New Tab() With {
			.Name = "Grid",
			.Caption = "Projects At Risk"
		}

		' The tab is tied to a security group by name, which uses the same literal as the grid and
		' its columns.
		GridTab.ControlPermissions.SecurityGroup = "Projects At Risk"

		' Each filter control's Name repeats its property name, and IsFilter is set on the control
		' while IsFilterLabel is set on its caption label; the other filter inputs follow the same
		' pattern.
		AssignedToUIDFilterComboBox = New ComboBox() With {
			.Name = "AssignedToUIDFilterComboBox",
			.IsFilter = True,
			.Height = 23
		}
		AssignedToUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AuthenticatedUser
		AssignedToUIDFilterComboBox_Label = New Label() With {
			.IsFilterLabel = True,
			.ForeColor = Color.White,
			.Caption = "File Holder:"
		}
		AssignedToUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AuthenticatedUser

		ClientIDFilterSelector = New NonMaskedTextBox() With {
			.Name = "ClientIDFilterSelector",
			.IsFilter = True,
			.Height = 23
		}
		' Unlike the other three filter inputs, the client selector and its label use
		' NeedsPermission instead of AuthenticatedUser.
		ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.NeedsPermission
		ClientIDFilterSelector_Label = New Label() With {
			.IsFilterLabel = True,
			.ForeColor = Color.White,
			.Caption = "Client:"
		}
		ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.NeedsPermission

		' No name, height or permission type is set on this button, so those values come from the
		' Button class defaults.
		ClientIDFilterSelector_Button = New Button() With {
			.Caption = ">>"
		}
		TaxAuthorityIDFilterComboBox = New ComboBox() With {
			.Name = "TaxAuthorityIDFilterComboBox",
			.IsFilter = True,
			.Height = 23
		}
		TaxAuthorityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AuthenticatedUser
		TaxAuthorityIDFilterComboBox_Label = New Label() With {
			.IsFilterLabel = True,
			.ForeColor = Color.White,
			.Caption = "Tax Authority:"
		}
		TaxAuthorityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AuthenticatedUser
		ProjectTypeIDFilterComboBox = New ComboBox() With {
			.Name = "ProjectTypeIDFilterComboBox",
			.IsFilter = True,
			.Height = 23
		}
		ProjectTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.AuthenticatedUser
		ProjectTypeIDFilterComboBox_Label = New Label() With {
			.IsFilterLabel = True,
			.ForeColor = Color.White,
			.Caption = "Project Type:"
		}
		ProjectTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.AuthenticatedUser

		' The six COLUMN_ entries use literal names, no caption, the Everyone permission and
		' TextBox type. Only COLUMN_ERRORBUTTON differs: it gives 21 as its fourth argument and is
		' pinned to the left, so Telerik keeps it in view during horizontal scrolling.
		Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Everyone, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Everyone, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Everyone, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Everyone, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Everyone, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Everyone, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


		' The six ID columns take their names from the Project_AtRiskList.Fields constants, use
		' ColumnType.Text, and have no caption or group. ProjectID uses the same constant that the
		' Grid constructor below receives.
		Grid_Columns.AssignedToUID = New GridColumn(Project_AtRiskList.Fields.ASSIGNEDTOUID, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Everyone, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.ClientID = New GridColumn(Project_AtRiskList.Fields.CLIENTID, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Everyone, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.ProjectID = New GridColumn(Project_AtRiskList.Fields.PROJECTID, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Everyone, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.ProjectTypeID = New GridColumn(Project_AtRiskList.Fields.PROJECTTYPEID, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Everyone, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.TaxAuthorityID = New GridColumn(Project_AtRiskList.Fields.TAXAUTHORITYID, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Everyone, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.TrafficLightID = New GridColumn(Project_AtRiskList.Fields.TRAFFICLIGHTID, ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Everyone, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' From here on, the captioned columns use NeedsPermission and the "Projects At Risk"
		' group. They are assigned in the same order in which the Grid_Columns properties are
		' declared.
		Grid_Columns.AssignedToUserDisplayName = New GridColumn(Project_AtRiskList.Fields.ASSIGNEDTOUSERDISPLAYNAME, ColumnType.TextBox, "File Holder", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, 152, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.ClientName = New GridColumn(Project_AtRiskList.Fields.CLIENTNAME, ColumnType.TextBox, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, 127, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' The spacer columns have no data constant and use 5 as their fourth argument. By position
		' they split the captioned columns into groups: file holder and client; project details
		' and status; days and KPI results; next date and KPI status. The last spacer sits in the
		' right-pinned block.
		Grid_Columns.PostSeparator113587 = New GridColumn("PostSeparator113587", ColumnType.Spacer, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' An embedded vbCrLf splits the caption into two header lines, here "Tax" over "Year"; the
		' other two-word headers are built the same way.
		Grid_Columns.TaxYearText = New GridColumn(Project_AtRiskList.Fields.TAXYEARTEXT, ColumnType.TextBox, "Tax" & vbCrLf & "Year", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, 11, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.TaxAuthorityName = New GridColumn(Project_AtRiskList.Fields.TAXAUTHORITYNAME, ColumnType.TextBox, "Tax" & vbCrLf & "Authority", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, 25, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.ProjectTypeCode = New GridColumn(Project_AtRiskList.Fields.PROJECTTYPECODE, ColumnType.TextBox, "Project" & vbCrLf & "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, 25, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.ProjectName = New GridColumn(Project_AtRiskList.Fields.PROJECTNAME, ColumnType.TextBox, "Project" & vbCrLf & "Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, 50, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.ParentProjectShortName = New GridColumn(Project_AtRiskList.Fields.PARENTPROJECTSHORTNAME, ColumnType.TextBox, "Parent" & vbCrLf & "Project", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, 78, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.AssignedToWorkflowStatusName = New GridColumn(Project_AtRiskList.Fields.ASSIGNEDTOWORKFLOWSTATUSNAME, ColumnType.TextBox, "Current Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, 50, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.PostSeparator113578 = New GridColumn("PostSeparator113578", ColumnType.Spacer, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' Under .NET custom numeric formatting, the first pattern adds group separators, keeps at
		' least one integer digit and shows up to three decimals, so 1234.5 becomes "1,234.5". The
		' "g3" general format keeps three significant digits, so the same value becomes
		' "1.23E+03".
		Grid_Columns.TeamRoleDays = New GridColumn(Project_AtRiskList.Fields.TEAMROLEDAYS, ColumnType.Text, "Days In" & vbCrLf & "Role", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, Nothing, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
		Grid_Columns.RoleKPIStatusName = New GridColumn(Project_AtRiskList.Fields.ROLEKPISTATUSNAME, ColumnType.TextBox, "Role" & vbCrLf & "KPI Performance", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, 30, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.InHouseDays = New GridColumn(Project_AtRiskList.Fields.INHOUSEDAYS, ColumnType.Text, "Days In" & vbCrLf & "House", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, Nothing, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
		Grid_Columns.InHouseKPIStatusName = New GridColumn(Project_AtRiskList.Fields.INHOUSEKPISTATUSNAME, ColumnType.TextBox, "In House" & vbCrLf & "KPI Performance", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, 30, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.PostSeparator113581 = New GridColumn("PostSeparator113581", ColumnType.Spacer, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' This is the only column aligned MiddleCenter. Its "dd MMM yyyy" pattern gives a
		' two-digit day, the culture's abbreviated month name and a four-digit year.
		Grid_Columns.NextWorkingDate = New GridColumn(Project_AtRiskList.Fields.NEXTWORKINGDATE, ColumnType.TextBox, "Next" & vbCrLf & "Working Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, Nothing, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
		Grid_Columns.ProjectStatusName = New GridColumn(Project_AtRiskList.Fields.PROJECTSTATUSNAME, ColumnType.TextBox, "KPI Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.NeedsPermission, False, False, False, False, 30, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' This spacer, AtRiskText and EditProjectButton are all pinned to the right, so Telerik
		' keeps them visible together at the grid's right edge while the middle columns scroll.
		Grid_Columns.PreSeparator113579 = New GridColumn("PreSeparator113579", ColumnType.Spacer, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.NeedsPermission, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		Grid_Columns.AtRiskText = New GridColumn(Project_AtRiskList.Fields.ATRISKTEXT, ColumnType.TextBox, "Reason" & vbCrLf & "At Risk", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.NeedsPermission, False, False, False, False, 29, Nothing, Nothing, "Projects At Risk", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
		' Unlike the data columns, this one uses a literal name rather than a Fields constant, is
		' a Hyperlink with caption ">>", passes True as its seventh argument, uses
		' AuthenticatedUser, and belongs to the "Projects" group instead of "Projects At Risk".
		Grid_Columns.EditProjectButton = New GridColumn("GRID_EDITPROJECTBUTTON", ColumnType.Hyperlink, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.AuthenticatedUser, True, False, False, False, Nothing, Nothing, Nothing, "Projects", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

		' This must come after every Grid_Columns assignment. The Grid receives only the
		' structure's type, so it can only reach the column objects the shared properties hold at
		' this moment. Its third argument makes the ProjectID constant its key field.
		Grid = New Grid("Grid", GetType(Grid_Columns), Project_AtRiskList.Fields.PROJECTID, PermissionType.AuthenticatedUser, False, False, True, False, False, False, "Projects At Risk", False, Nothing, Nothing, Nothing, False, False)
		' The tab strip holds the single grid tab, and its second argument repeats GridTab's name
		' "Grid", so renaming the tab means changing both strings.
		Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)(New Tab() {GridTab}), "Grid")
		Tabs.UseCustomKeyHandlers(_cfg)

	End Sub

	''' <summary>
	''' Holds only Shared properties, so an instance carries no state; each Fields constructor
	''' overwrites every property, and all Fields instances and their grids see the most recently
	''' built set.
	''' </summary>
	Friend Structure Grid_Columns

		Public Shared Property COLUMN_ISVALID As GridColumn
		Public Shared Property COLUMN_HASCHANGED As GridColumn
		Public Shared Property COLUMN_ISDELETED As GridColumn
		Public Shared Property COLUMN_ERRORFLAG As GridColumn
		Public Shared Property COLUMN_ERRORBUTTON As GridColumn
		Public Shared Property COLUMN_ERRORTEXT As GridColumn


		Public Shared Property AssignedToUID As GridColumn
		Public Shared Property ClientID As GridColumn
		Public Shared Property ProjectID As GridColumn
		Public Shared Property ProjectTypeID As GridColumn
		Public Shared Property TaxAuthorityID As GridColumn
		Public Shared Property TrafficLightID As GridColumn
		Public Shared Property AssignedToUserDisplayName As GridColumn
		Public Shared Property ClientName As GridColumn
		Public Shared Property PostSeparator113587 As GridColumn
		Public Shared Property TaxYearText As GridColumn
		Public Shared Property TaxAuthorityName As GridColumn
		Public Shared Property ProjectTypeCode As GridColumn
		Public Shared Property ProjectName As GridColumn
		Public Shared Property ParentProjectShortName As GridColumn
		Public Shared Property AssignedToWorkflowStatusName As GridColumn
		Public Shared Property PostSeparator113578 As GridColumn
		Public Shared Property TeamRoleDays As GridColumn
		Public Shared Property RoleKPIStatusName As GridColumn
		Public Shared Property InHouseDays As GridColumn
		Public Shared Property InHouseKPIStatusName As GridColumn
		Public Shared Property PostSeparator113581 As GridColumn
		Public Shared Property NextWorkingDate As GridColumn
		Public Shared Property ProjectStatusName As GridColumn
		Public Shared Property PreSeparator113579 As GridColumn
		Public Shared Property AtRiskText As GridColumn
		Public Shared Property EditProjectButton As GridColumn


	End Structure

End Class
End Namespace
