Option Explicit On
Option Strict On
Option Infer Off

Imports System.Drawing
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DTO
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings

Namespace Project.List
	''' <summary>
	''' Builds the controls, filters, action buttons and grid column definitions of the All Projects
	''' list, each with its permission setting. The constructor only creates and configures these
	''' objects; it loads no data.
	''' </summary>
	Public Class Fields
		Implements IFields

#Region " Properties "

		''' <summary>
		''' Being ReadOnly, this can be assigned only inside New. The only reader in this class is
		''' the UseCustomKeyHandlers call at the end of the constructor, so the tab strip's key
		''' handlers get exactly the object the caller passed in.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		' Header Panel Controls
		Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
		''' <summary>
		''' Only the three header labels are tied to IFields through Implements clauses. Every other
		''' control here is reached through this class alone. The subtitle label gets font size 12
		''' and a yellow fore colour in New, but no caption, so it starts with no text set by this
		''' class.
		''' </summary>
		Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
		''' <summary>
		''' The caption joins DisplayName and UserRole with a spaced dash. A user whose display name
		''' is "X" and whose role is "Y" sees "X - Y". WFSV.CurrentUser is read twice while the
		''' label is built, once for each part.
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

		' Filter Panel Controls
		Public Property FilterPanelClearButton As Button
		''' <summary>
		''' The Filter and Clear buttons, like the collapse and expand pair, get a caption and the
		''' common button height of 29. New gives them no Name and no ControlPermissions setting,
		''' unlike the three filter-panel labels, which are set to Write further down.
		''' </summary>
		Public Property FilterPanelFilterButton As Button
		Public Property FilterPanelExpandedFilterLabel As Label
		Public Property FilterPanelCollapsedFilterLabel As Label
		''' <summary>
		''' The two "Filters" labels and the two arrow buttons come in pairs. One label lays its
		''' text out normally and the other with Orientation.Vertical; one button reads "&lt;&lt;"
		''' and the other "&gt;&gt;". Both buttons have height 29.
		''' </summary>
		Public Property FilterPanelCollapseButton As Button
		Public Property FilterPanelExpandButton As Button
		''' <summary>
		''' Starts with an empty caption. New gives it GetFont(8, True) and the colour channels 255,
		''' 247, 91, and gives it a Write design permission together with the two Filters labels.
		''' </summary>
		Public Property Filter_ValidationLabel As Label

		' Window properties
		Public Property AppScreenID As Integer? = 4650
		' Tabs
		Public Property Tabs As TabStrip
		' Main Grid
		Public Property GridTab As Tab
		''' <summary>
		''' Both add buttons have IsDataAction True and their own security groups, "Project Add" and
		''' "Project Copy". The export button has IsDataAction False and shares "All Projects" with
		''' the tab, the grid and the displayed columns.
		''' </summary>
		Public Property AddProjectButton As Button
		Public Property AddProject_CopyButton As Button
		Public Property ExportReportButton As Button
		''' <summary>
		''' Each filter control except the client selector's button is paired with a property of the
		''' same name plus _Label. The control's Name string equals its property name, it has
		''' IsFilter True and height 23, and its label has IsFilterLabel True, white text and a
		''' caption that ends in a colon. A new filter built the same way gets the same settings as
		''' the others.
		''' </summary>
		Public Property TaxContactUIDFilterComboBox As ComboBox
		Public Property TaxContactUIDFilterComboBox_Label As Label
		Public Property AdminUIDFilterComboBox As ComboBox
		Public Property AdminUIDFilterComboBox_Label As Label
		''' <summary>
		''' The client filter is a NonMaskedTextBox with a "&gt;&gt;" button beside it rather than a
		''' combo box. The ClientID property below is a nullable Integer that New never assigns, so
		''' it stays Nothing until other code sets it.
		''' </summary>
		Public Property ClientIDFilterSelector As NonMaskedTextBox
		Public Property ClientID As Integer?
		''' <summary>
		''' Every other button built in New gets a Height of 29; this one gets none. Like the
		''' filter-panel buttons, it also has no Name and no ControlPermissions setting. Its caption
		''' "&gt;&gt;" is the same as FilterPanelExpandButton's, so the two can be told apart only
		''' by their property, not by their text.
		''' </summary>
		Public Property ClientIDFilterSelector_Button As Button
		Public Property ClientIDFilterSelector_Label As Label
		''' <summary>
		''' The caption of this combo is "Current Status:". In the grid, the header "Current Status"
		''' belongs to AssignedToWorkflowStatusName, while the hidden FilterWorkflowStatusID column
		''' shares this control's name stem.
		''' </summary>
		Public Property FilterWorkflowStatusIDFilterComboBox As ComboBox
		Public Property FilterWorkflowStatusIDFilterComboBox_Label As Label
		''' <summary>
		''' Every filter control's name stem also names a Grid_Columns entry: TaxContactUID,
		''' AdminUID, ClientID, FilterWorkflowStatusID, FilterTaxYear, TaxAuthorityID,
		''' ProjectTypeID, HasNoParentProject, OfficeID, ProjectComplexityID, AssignedToUID,
		''' TeamMemberUID, ProjectStatusID and, for both date pickers, CompletedDate. Each of those
		''' columns has no caption and PermissionType.Read.
		''' </summary>
		Public Property FilterTaxYearFilterComboBox As ComboBox
		Public Property FilterTaxYearFilterComboBox_Label As Label
		Public Property TaxAuthorityIDFilterComboBox As ComboBox
		Public Property TaxAuthorityIDFilterComboBox_Label As Label
		Public Property ProjectTypeIDFilterComboBox As ComboBox
		Public Property ProjectTypeIDFilterComboBox_Label As Label
		''' <summary>
		''' This is the only check-box filter among the filter controls. Its caption speaks of
		''' excluding child projects, and its matching Grid_Columns.HasNoParentProject is a hidden
		''' Boolean column. The displayed columns about parent and child links are ChildProjectCount
		''' and ParentProjectFullName.
		''' </summary>
		Public Property HasNoParentProjectFilterCheckBox As CheckBox
		Public Property HasNoParentProjectFilterCheckBox_Label As Label
		Public Property OfficeIDFilterComboBox As ComboBox
		Public Property OfficeIDFilterComboBox_Label As Label
		Public Property ProjectComplexityIDFilterComboBox As ComboBox
		Public Property ProjectComplexityIDFilterComboBox_Label As Label
		''' <summary>
		''' Captions do not follow the property names. AssignedToUID is shown as "File Holder",
		''' TeamMemberUID as "User in Any Role", ProjectStatusID as "KPI Status" and
		''' FilterWorkflowStatusID as "Current Status".
		''' </summary>
		Public Property AssignedToUIDFilterComboBox As ComboBox
		Public Property AssignedToUIDFilterComboBox_Label As Label
		''' <summary>
		''' TeamMemberUID has a hidden column, but no Grid_Columns entry carries a team-member
		''' display name. The displayed user columns are File Holder, Admin, Tax Contact /
		''' Coordinator, Frontloader, Preparer, Reviewer and Signer.
		''' </summary>
		Public Property TeamMemberUIDFilterComboBox As ComboBox
		Public Property TeamMemberUIDFilterComboBox_Label As Label
		''' <summary>
		''' The label caption "KPI Status:" matches the header of ProjectStatusName, the captioned
		''' column pinned right. ProjectStatusID itself is a hidden DoubleNumber column.
		''' </summary>
		Public Property ProjectStatusIDFilterComboBox As ComboBox
		Public Property ProjectStatusIDFilterComboBox_Label As Label
		''' <summary>
		''' The From and To pickers are built with the same limits, the same format and the same
		''' height, and differ only in Name and label caption. Their "dd/MM/yyyy" format puts the
		''' day first, so the fifth day of the third month shows as 05/03 followed by the four-digit
		''' year.
		''' </summary>
		Public Property CompletedDateFromFilterDatePicker As DatePicker
		Public Property CompletedDateFromFilterDatePicker_Label As Label
		Public Property CompletedDateToFilterDatePicker As DatePicker
		Public Property CompletedDateToFilterDatePicker_Label As Label
		''' <summary>
		''' These properties are Shared, so the type holds one set of columns, not one per screen.
		''' Every call to New replaces them, and a Fields built earlier then sees the columns of the
		''' latest one.
		''' </summary>
		Friend Structure Grid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn
			''' <summary>
			''' From here to TrafficLightID, the hidden ID and flag columns take their names from
			''' Project_List.Fields constants rather than from these property names. Changing one of
			''' those constants renames the column wherever that constant is used, including the
			''' Grid's key argument for PROJECTID.
			''' </summary>
			Public Shared Property AdminUID As GridColumn
			Public Shared Property AssignedToUID As GridColumn
			Public Shared Property ClientID As GridColumn
			''' <summary>
			''' FilterTaxYear is a DoubleNumber column. The year the user sees comes from
			''' TaxYearText, a Bound column captioned "Tax" &amp; vbCrLf &amp; "Year". That caption
			''' is nine characters: three letters, the CR LF pair and four letters.
			''' </summary>
			Public Shared Property FilterTaxYear As GridColumn
			Public Shared Property FilterWorkflowStatusID As GridColumn
			Public Shared Property HasLegacyProject As GridColumn
			Public Shared Property HasNoParentProject As GridColumn
			''' <summary>
			''' LegacyProjectID and TrafficLightID have hidden columns but no filter control in this
			''' class. LegacyProjectID sits beside HasLegacyProject, which feeds the legacy edit
			''' button.
			''' </summary>
			Public Shared Property LegacyProjectID As GridColumn
			Public Shared Property OfficeID As GridColumn
			Public Shared Property ProjectComplexityID As GridColumn
			Public Shared Property ProjectID As GridColumn
			Public Shared Property ProjectStatusID As GridColumn
			Public Shared Property ProjectTypeID As GridColumn
			Public Shared Property TaxAuthorityID As GridColumn
			Public Shared Property TaxContactUID As GridColumn
			Public Shared Property TeamMemberUID As GridColumn
			Public Shared Property TrafficLightID As GridColumn
			Public Shared Property ClientRef As GridColumn
			Public Shared Property ClientName As GridColumn
			Public Shared Property ClientEmailAddress As GridColumn
			Public Shared Property OfficeName As GridColumn
			''' <summary>
			''' PostSeparator111713, PreSeparator112579 and PreSeparator113405 are the only
			''' ColumnType.GridColumnSeparator entries. Each is named by a literal string, takes 5
			''' in the fourth argument and gets no group string. They differ only in pinning: left,
			''' none and right.
			''' </summary>
			Public Shared Property PostSeparator111713 As GridColumn
			Public Shared Property AssignedToWorkflowStatusName As GridColumn
			Public Shared Property AssignedToUserDisplayName As GridColumn
			Public Shared Property TaxYearText As GridColumn
			Public Shared Property TaxAuthorityName As GridColumn
			Public Shared Property ProjectTypeCode As GridColumn
			Public Shared Property ChildProjectCount As GridColumn
			Public Shared Property ProjectName As GridColumn
			Public Shared Property ParentProjectFullName As GridColumn
			Public Shared Property FormQty As GridColumn
			Public Shared Property ProjectComplexityName As GridColumn
			Public Shared Property IsUrgent As GridColumn
			''' <summary>
			''' CompositeDueDate is a Bound column given a date format and the caption "Due Date".
			''' CompletedDate, just below, is hidden, with no caption and no format, even though the
			''' two completed-date pickers filter on it.
			''' </summary>
			Public Shared Property CompositeDueDate As GridColumn
			Public Shared Property CompletedDate As GridColumn
			Public Shared Property PreSeparator112579 As GridColumn
			Public Shared Property AdminUserDisplayName As GridColumn
			Public Shared Property TaxContactUserDisplayName As GridColumn
			Public Shared Property FrontloaderUserDisplayName As GridColumn
			Public Shared Property PreparerUserDisplayName As GridColumn
			Public Shared Property ReviewerUserDisplayName As GridColumn
			Public Shared Property SignerUserDisplayName As GridColumn
			Public Shared Property SalesPersonUserDisplayName As GridColumn
			Public Shared Property WorkflowTypeName As GridColumn
			Public Shared Property InHouseDays As GridColumn
			Public Shared Property InHouseKPIStatusName As GridColumn
			Public Shared Property TeamRoleDays As GridColumn
			Public Shared Property RoleKPIStatusName As GridColumn
			Public Shared Property PreSeparator113405 As GridColumn
			Public Shared Property ProjectStatusName As GridColumn
			''' <summary>
			''' Both edit buttons use ColumnType.Button and PermissionType.Write, the only grid
			''' columns at Write. They are pinned right after ProjectStatusName.
			''' </summary>
			Public Shared Property EditLegacyProjectButton As GridColumn
			Public Shared Property EditProjectButton As GridColumn
		End Structure

		''' <summary>
		''' This is created after every Grid_Columns entry and before the TabStrip. It is the only
		''' control whose definition is bound to the Grid_Columns type itself rather than to
		''' individual objects.
		''' </summary>
		Public Property Grid As Grid

#End Region

#Region " Public Methods "

		''' <summary>
		''' Order matters in this constructor. _cfg is set first because UseCustomKeyHandlers needs
		''' it. HasLegacyProject is assigned before EditLegacyProjectButton, which reads it. All
		''' columns are assigned before the Grid is created.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration

			' Header Panel Controls
			Me.HeaderPanelTitleLabel = New Label() With {
					.Font = StyleHelper.GetFont(14),
					.ForeColor = Color.White,
					.Caption = "All Projects"
				}
			Me.HeaderPanelSubTitleLabel = New Label() With {
					.Font = StyleHelper.GetFont(12),
					.ForeColor = Color.Yellow
				}
			' The caption is built once, when these fields are constructed. A later change to
			' WFSV.CurrentUser does not update it.
			Me.HeaderPanelUserInfoLabel = New Label() With {
					.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
					.AutoSize = False,
					.Font = StyleHelper.GetFont(8.25F),
					.ForeColor = Color.White,
					.TextAlignment = ContentAlignment.TopRight
				}

			' Filter Panel Controls
			Me.FilterPanelExpandedFilterLabel = New Label() With {
					.Caption = "Filters",
					.Font = StyleHelper.GetFont(14),
					.ForeColor = Color.White
				}
			' The collapsed variant differs from FilterPanelExpandedFilterLabel only by
			' TextOrientation.Vertical; caption, font size 14 and white text are the same. A
			' change to one heading's caption or font has to be copied to the other to keep them
			' alike.
			Me.FilterPanelCollapsedFilterLabel = New Label() With {
					.Caption = "Filters",
					.Font = StyleHelper.GetFont(14),
					.ForeColor = Color.White,
					.TextOrientation = Orientation.Vertical
				}
			Me.FilterPanelCollapseButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
					.Caption = "<<",
					.Height = 29
				}
			Me.FilterPanelExpandButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
					.Caption = ">>",
					.Height = 29
				}
			' The & marks the access-key letter, as in Windows Forms. On this screen F, L, A, P
			' and X are taken, so a new caption should use another letter.
			Me.FilterPanelFilterButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
					.Caption = "&Filter",
					.Height = 29
				}
			Me.FilterPanelClearButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
					.Caption = "C&lear",
					.Height = 29
				}
			' Each colour channel passes through Byte, so a value outside 0–255 is rejected by
			' that conversion before FromArgb sees it.
			Me.Filter_ValidationLabel = New Label() _
						With {
							.Caption = "",
							.Font = StyleHelper.GetFont(8, True),
							.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(91, Byte), Integer))
						}

			' The three filter-panel labels get PermissionType.Write, the same design level as the
			' filter controls and their labels below. The collapse, expand, Filter and Clear
			' buttons get no permission setting in New.
			Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Write

			Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Write

			Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Write

			' Main Grid
			Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "All Projects"}
			' "All Projects" is repeated as the group for this tab, the export button, the grid
			' and most displayed columns. A rename has to reach every one of them.
			Me.GridTab.ControlPermissions.SecurityGroup = "All Projects"

			Me.AddProjectButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
					.Caption = "&Add Project",
					.Name = "AddProject",
					.Height = 29,
					.IsDataAction = True
				}
			' The tab, the three action buttons, the displayed columns and the grid are tied to
			' access through security group strings. The filter controls use
			' ControlPermissions.DesignPermissionType instead, so filters and data actions are
			' governed through different properties.
			Me.AddProjectButton.ControlPermissions.SecurityGroup = "Project Add"

			' The caption says Project Rollover, but the Name stays AddProject_Copy and the group
			' is "Project Copy". Anything that finds the button by name has to use
			' AddProject_Copy.
			Me.AddProject_CopyButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
					.Caption = "&Project Rollover",
					.Name = "AddProject_Copy",
					.Height = 29,
					.IsDataAction = True
				}
			Me.AddProject_CopyButton.ControlPermissions.SecurityGroup = "Project Copy"

			Me.ExportReportButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
					.Caption = "E&xport to Excel",
					.Name = "ExportReport",
					.Height = 29,
					.IsDataAction = False
				}
			' This button shares "All Projects" with the tab and grid. Access to export therefore
			' follows that group, while adding and rolling over projects have groups of their own.
			Me.ExportReportButton.ControlPermissions.SecurityGroup = "All Projects"

			' The caption "Tax Contact / Coordinator:" matches the displayed
			' TaxContactUserDisplayName header, which is split over two lines before "/
			' Coordinator".
			Me.TaxContactUIDFilterComboBox = New ComboBox() With {
					.Name = "TaxContactUIDFilterComboBox",
					.IsFilter = True,
					.Height = 23
				}
			Me.TaxContactUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.TaxContactUIDFilterComboBox_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "Tax Contact / Coordinator:"
						}
			Me.TaxContactUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.AdminUIDFilterComboBox = New ComboBox() With {
					.Name = "AdminUIDFilterComboBox",
					.IsFilter = True,
					.Height = 23
				}
			Me.AdminUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.AdminUIDFilterComboBox_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "Admin:"
						}
			Me.AdminUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.ClientIDFilterSelector = New NonMaskedTextBox() _
						With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
			' The client selector and its label use PermissionType.Readable, where every other
			' filter control uses Write.
			Me.ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Readable
			Me.ClientIDFilterSelector_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "Client:"
						}
			Me.ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Readable
			Me.ClientIDFilterSelector_Button = New RalnoRo.WinForms.Controls.Buttons.Button() _
					With {.Caption = ">>"}
			Me.FilterWorkflowStatusIDFilterComboBox = New ComboBox() With {
					.Name = "FilterWorkflowStatusIDFilterComboBox",
					.IsFilter = True,
					.Height = 23
				}
			Me.FilterWorkflowStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.FilterWorkflowStatusIDFilterComboBox_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "Current Status:"
						}
			Me.FilterWorkflowStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.FilterTaxYearFilterComboBox = New ComboBox() With {
					.Name = "FilterTaxYearFilterComboBox",
					.IsFilter = True,
					.Height = 23
				}
			Me.FilterTaxYearFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.FilterTaxYearFilterComboBox_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "Tax Year:"
						}
			Me.FilterTaxYearFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.TaxAuthorityIDFilterComboBox = New ComboBox() With {
					.Name = "TaxAuthorityIDFilterComboBox",
					.IsFilter = True,
					.Height = 23
				}
			Me.TaxAuthorityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.TaxAuthorityIDFilterComboBox_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "Tax Authority:"
						}
			Me.TaxAuthorityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.ProjectTypeIDFilterComboBox = New ComboBox() With {
					.Name = "ProjectTypeIDFilterComboBox",
					.IsFilter = True,
					.Height = 23
				}
			Me.ProjectTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.ProjectTypeIDFilterComboBox_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "Project Type:"
						}
			Me.ProjectTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.HasNoParentProjectFilterCheckBox = New CheckBox() _
						With {.Name = "HasNoParentProjectFilterCheckBox", .IsFilter = True, .Height = 23}
			Me.HasNoParentProjectFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.HasNoParentProjectFilterCheckBox_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "Exclude Child Projects?:"
						}
			Me.HasNoParentProjectFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.OfficeIDFilterComboBox = New ComboBox() With {
					.Name = "OfficeIDFilterComboBox",
					.IsFilter = True,
					.Height = 23
				}
			Me.OfficeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.OfficeIDFilterComboBox_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "Office:"
						}
			Me.OfficeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.ProjectComplexityIDFilterComboBox = New ComboBox() _
						With {.Name = "ProjectComplexityIDFilterComboBox", .IsFilter = True, .Height = 23}
			Me.ProjectComplexityIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.ProjectComplexityIDFilterComboBox_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "Complexity:"
						}
			Me.ProjectComplexityIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.AssignedToUIDFilterComboBox = New ComboBox() With {
					.Name = "AssignedToUIDFilterComboBox",
					.IsFilter = True,
					.Height = 23
				}
			Me.AssignedToUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.AssignedToUIDFilterComboBox_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "File Holder:"
						}
			Me.AssignedToUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.TeamMemberUIDFilterComboBox = New ComboBox() With {
					.Name = "TeamMemberUIDFilterComboBox",
					.IsFilter = True,
					.Height = 23
				}
			Me.TeamMemberUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.TeamMemberUIDFilterComboBox_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "User in Any Role:"
						}
			Me.TeamMemberUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.ProjectStatusIDFilterComboBox = New ComboBox() With {
					.Name = "ProjectStatusIDFilterComboBox",
					.IsFilter = True,
					.Height = 23
				}
			Me.ProjectStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.ProjectStatusIDFilterComboBox_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "KPI Status:"
						}
			Me.ProjectStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			' CType from String to Date goes through the current culture. The literal limits read
			' the same as dd/MM or MM/dd only because day and month are both 01. A limit with a
			' day above 12 could fail or swap day and month under another culture.
			Me.CompletedDateFromFilterDatePicker = _
						New DatePicker() _
						With {
							.Name = "CompletedDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy",
							 .MinValue = CType("01/01/1900", DateTime),
							 .MaxValue = CType("01/01/2050", DateTime),
							.IsFilter = True,
							.Height = 23
						}
			Me.CompletedDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.CompletedDateFromFilterDatePicker_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "Completed Date From:"
						}
			Me.CompletedDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
			' Same culture rule as the From picker: keep the day and month in these literal limits
			' equal, or the conversion depends on the culture.
			Me.CompletedDateToFilterDatePicker = _
						New DatePicker() _
						With {
							.Name = "CompletedDateToFilterDatePicker", .FormatString = "dd/MM/yyyy",
							.MinValue = CType("01/01/1900", DateTime),
							 .MaxValue = CType("01/01/2050", DateTime),
							.IsFilter = True,
							.Height = 23
						}
			Me.CompletedDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Write
			Me.CompletedDateToFilterDatePicker_Label = New Label() _
						With {
							.IsFilterLabel = True, .ForeColor = System.Drawing.Color.White,
							 .Caption = "Completed Date To:"
						}
			Me.CompletedDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Write

			' The six COLUMN_ entries are named by literal strings, not Project_List.Fields
			' constants. COLUMN_ERRORBUTTON is the only one of them pinned left and given 21 in
			' the fourth argument.
			Grid_Columns.COLUMN_ISVALID =
					New GridColumn("COLUMN_ISVALID", ColumnType.Bound, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.COLUMN_HASCHANGED =
					New GridColumn("COLUMN_HASCHANGED", ColumnType.Bound, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.COLUMN_ISDELETED =
					New GridColumn("COLUMN_ISDELETED", ColumnType.Bound, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.COLUMN_ERRORFLAG =
					New GridColumn("COLUMN_ERRORFLAG", ColumnType.Bound, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.COLUMN_ERRORBUTTON =
					New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Bound, Nothing, 21,
								   PinnedColumnPosition.Left, PermissionType.Read, False, False, False, False)
			Grid_Columns.COLUMN_ERRORTEXT =
					New GridColumn("COLUMN_ERRORTEXT", ColumnType.Bound, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			' The ID and flag columns carry no caption and use PermissionType.Read. The displayed
			' columns further down carry a caption, PermissionType.Readable and a group string.
			Grid_Columns.AdminUID =
					New GridColumn(Project_List.Fields.ADMINUID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			' The hidden ID columns use ColumnType.DoubleNumber, the same type as
			' ChildProjectCount, FormQty and the day columns. Among the hidden columns, only
			' HasLegacyProject and HasNoParentProject use ColumnType.Boolean.
			Grid_Columns.AssignedToUID =
					New GridColumn(Project_List.Fields.ASSIGNEDTOUID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.ClientID =
					New GridColumn(Project_List.Fields.CLIENTID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.FilterTaxYear =
					New GridColumn(Project_List.Fields.FILTERTAXYEAR, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.FilterWorkflowStatusID =
					New GridColumn(Project_List.Fields.FILTERWORKFLOWSTATUSID, ColumnType.DoubleNumber, Nothing,
								   Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False,
								   False)
			' This is the only column passed into another column's constructor. It is handed to
			' EditLegacyProjectButton as that column's last argument.
			Grid_Columns.HasLegacyProject =
					New GridColumn(Project_List.Fields.HASLEGACYPROJECT, ColumnType.Boolean, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.HasNoParentProject =
					New GridColumn(Project_List.Fields.HASNOPARENTPROJECT, ColumnType.Boolean, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.LegacyProjectID =
					New GridColumn(Project_List.Fields.LEGACYPROJECTID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.OfficeID =
					New GridColumn(Project_List.Fields.OFFICEID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.ProjectComplexityID =
					New GridColumn(Project_List.Fields.PROJECTCOMPLEXITYID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.ProjectID =
					New GridColumn(Project_List.Fields.PROJECTID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.ProjectStatusID =
					New GridColumn(Project_List.Fields.PROJECTSTATUSID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.ProjectTypeID =
					New GridColumn(Project_List.Fields.PROJECTTYPEID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.TaxAuthorityID =
					New GridColumn(Project_List.Fields.TAXAUTHORITYID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.TaxContactUID =
					New GridColumn(Project_List.Fields.TAXCONTACTUID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.TeamMemberUID =
					New GridColumn(Project_List.Fields.TEAMMEMBERUID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.TrafficLightID =
					New GridColumn(Project_List.Fields.TRAFFICLIGHTID, ColumnType.DoubleNumber, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			' The caption "Client ID" belongs to ClientRef, a Bound text column pinned left.
			' Grid_Columns.ClientID is the hidden DoubleNumber column that shares the client
			' filter's stem.
			Grid_Columns.ClientRef =
					New GridColumn(Project_List.Fields.CLIENTREF, ColumnType.Bound, "Client ID", Nothing,
								   PinnedColumnPosition.Left, PermissionType.Readable, False, False, False, False, 16,
								   Nothing, Nothing, "All Projects")
			' ClientRef, ClientName and OfficeName are the three captioned columns pinned left,
			' each at Readable with the "All Projects" group. With COLUMN_ERRORBUTTON and
			' PostSeparator111713 they make up everything given PinnedColumnPosition.Left.
			Grid_Columns.ClientName =
					New GridColumn(Project_List.Fields.CLIENTNAME, ColumnType.Bound, "Client", Nothing,
								   PinnedColumnPosition.Left, PermissionType.Readable, False, False, False, False, 127,
								   Nothing, Nothing, "All Projects")
			' Although it is assigned between ClientName and OfficeName, this column is hidden: no
			' caption, PermissionType.Read and unpinned.
			Grid_Columns.ClientEmailAddress =
					New GridColumn(Project_List.Fields.CLIENTEMAILADDRESS, ColumnType.Bound, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.OfficeName =
					New GridColumn(Project_List.Fields.OFFICENAME, ColumnType.Bound, "Office", Nothing,
								   PinnedColumnPosition.Left, PermissionType.Readable, False, False, False, False, 25,
								   Nothing, Nothing, "All Projects")
			' Pinned left together with ClientRef, ClientName and OfficeName, so it stays at the
			' edge of that block while the unpinned columns scroll.
			Grid_Columns.PostSeparator111713 =
					New GridColumn("PostSeparator111713", ColumnType.GridColumnSeparator, Nothing, 5,
								   PinnedColumnPosition.Left, PermissionType.Readable, False, False, False, False, Nothing,
								   Nothing, Nothing)
			' Joining two words with vbCrLf puts a line break in the header text, so "Current" and
			' "Status" sit on separate lines. Tax Year, Project Type, No of Child Projects,
			' Project Name, Parent Project, Form Qty and Tax Contact / Coordinator are split the
			' same way.
			Grid_Columns.AssignedToWorkflowStatusName =
					New GridColumn(Project_List.Fields.ASSIGNEDTOWORKFLOWSTATUSNAME, ColumnType.Bound,
								   "Current" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None,
								   PermissionType.Readable, False, False, False, False, 50, Nothing, Nothing,
								   "All Projects")
			Grid_Columns.AssignedToUserDisplayName =
					New GridColumn(Project_List.Fields.ASSIGNEDTOUSERDISPLAYNAME, ColumnType.Bound, "File Holder",
								   Nothing, PinnedColumnPosition.None, PermissionType.Readable, False, False, False,
								   False, 152, Nothing, Nothing, "All Projects")
			Grid_Columns.TaxYearText =
					New GridColumn(Project_List.Fields.TAXYEARTEXT, ColumnType.Bound, "Tax" & vbCrLf & "Year", Nothing,
								   PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, 11,
								   Nothing, Nothing, "All Projects")
			' There is a Tax Authority filter, but the authority's name column is hidden, with no
			' caption and PermissionType.Read.
			Grid_Columns.TaxAuthorityName =
					New GridColumn(Project_List.Fields.TAXAUTHORITYNAME, ColumnType.Bound, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.ProjectTypeCode =
					New GridColumn(Project_List.Fields.PROJECTTYPECODE, ColumnType.Bound, "Project" & vbCrLf & "Type",
								   Nothing, PinnedColumnPosition.None, PermissionType.Readable, False, False, False,
								   False, 25, Nothing, Nothing, "All Projects")
			' "n0" rounds to a whole number with group separators, so 1234.6 shows as 1,235 in an
			' English culture.
			Grid_Columns.ChildProjectCount =
					New GridColumn(Project_List.Fields.CHILDPROJECTCOUNT, ColumnType.DoubleNumber,
								   "No of Child" & vbCrLf & "Projects", 60, PinnedColumnPosition.None,
								   PermissionType.Readable, False, False, False, False, Nothing, Nothing, Nothing,
								   "All Projects", Nothing, Nothing, False, Nothing, ContentAlignment.MiddleRight,
								   Nothing, Nothing, Nothing, "n0", "n0")
			Grid_Columns.ProjectName =
					New GridColumn(Project_List.Fields.PROJECTNAME, ColumnType.Bound,
								   "Project" & vbCrLf & "Name", Nothing, PinnedColumnPosition.None,
								   PermissionType.Readable, False, False, False, False, 50, Nothing, Nothing,
								   "All Projects")
			Grid_Columns.ParentProjectFullName =
					New GridColumn(Project_List.Fields.PARENTPROJECTFULLNAME, ColumnType.Bound,
								   "Parent" & vbCrLf & "Project", Nothing, PinnedColumnPosition.None,
								   PermissionType.Readable, False, False, False, False, 220, Nothing, Nothing,
								   "All Projects")
			' Same "n0" formatting as ChildProjectCount: no decimals, rounded, with group
			' separators.
			Grid_Columns.FormQty =
					New GridColumn(Project_List.Fields.FORMQTY, ColumnType.DoubleNumber, "Form" & vbCrLf & "Qty",
								   60, PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False,
								   Nothing, Nothing, Nothing, "All Projects", Nothing, Nothing, False, Nothing,
								   ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0")
			Grid_Columns.ProjectComplexityName =
					New GridColumn(Project_List.Fields.PROJECTCOMPLEXITYNAME, ColumnType.Bound, "Complexity", Nothing,
								   PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, 15,
								   Nothing, Nothing, "All Projects")
			' This is the only captioned Boolean column. It is centred and takes 60 in the fourth
			' argument, the same as ChildProjectCount and FormQty.
			Grid_Columns.IsUrgent =
					New GridColumn(Project_List.Fields.ISURGENT, ColumnType.Boolean, "Urgent?", 60,
								   PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False,
								   Nothing, Nothing, Nothing, "All Projects", Nothing, Nothing, False, Nothing,
								   ContentAlignment.MiddleCenter)
			' "dd MMM yyyy" shows a two-digit day, the culture's abbreviated month name and a
			' four-digit year.
			Grid_Columns.CompositeDueDate =
					New GridColumn(Project_List.Fields.COMPOSITEDUEDATE, ColumnType.Bound, "Due Date", 90,
								   PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False,
								   Nothing, Nothing, Nothing, "All Projects", Nothing, Nothing, False, Nothing,
								   ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy",
								   "dd MMM yyyy")
			Grid_Columns.CompletedDate =
					New GridColumn(Project_List.Fields.COMPLETEDDATE, ColumnType.Bound, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			Grid_Columns.PreSeparator112579 =
					New GridColumn("PreSeparator112579", ColumnType.GridColumnSeparator, Nothing, 5,
								   PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False,
								   Nothing, Nothing, Nothing)
			' Admin, Tax Contact, Frontloader, Preparer, Reviewer and Signer all pass 152 in the
			' eleventh argument, as AssignedToUserDisplayName does. Captioned user columns
			' therefore share one value there.
			Grid_Columns.AdminUserDisplayName =
					New GridColumn(Project_List.Fields.ADMINUSERDISPLAYNAME, ColumnType.Bound, "Admin", Nothing,
								   PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, 152,
								   Nothing, Nothing, "All Projects")
			Grid_Columns.TaxContactUserDisplayName =
					New GridColumn(Project_List.Fields.TAXCONTACTUSERDISPLAYNAME, ColumnType.Bound,
								   "Tax Contact" & vbCrLf & "/ Coordinator", Nothing, PinnedColumnPosition.None,
								   PermissionType.Readable, False, False, False, False, 152, Nothing, Nothing,
								   "All Projects")
			Grid_Columns.FrontloaderUserDisplayName =
					New GridColumn(Project_List.Fields.FRONTLOADERUSERDISPLAYNAME, ColumnType.Bound, "Frontloader",
								   Nothing, PinnedColumnPosition.None, PermissionType.Readable, False, False, False,
								   False, 152, Nothing, Nothing, "All Projects")
			Grid_Columns.PreparerUserDisplayName =
					New GridColumn(Project_List.Fields.PREPARERUSERDISPLAYNAME, ColumnType.Bound, "Preparer", Nothing,
								   PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False, 152,
								   Nothing, Nothing, "All Projects")
			Grid_Columns.ReviewerUserDisplayName =
					New GridColumn(Project_List.Fields.REVIEWERUSERDISPLAYNAME, ColumnType.Bound, "Reviewer",
								   Nothing, PinnedColumnPosition.None, PermissionType.Readable, False, False, False,
								   False, 152, Nothing, Nothing, "All Projects")
			Grid_Columns.SignerUserDisplayName =
					New GridColumn(Project_List.Fields.SIGNERUSERDISPLAYNAME, ColumnType.Bound, "Signer",
								   Nothing, PinnedColumnPosition.None, PermissionType.Readable, False, False, False,
								   False, 152, Nothing, Nothing, "All Projects")
			' SalesPersonUserDisplayName and WorkflowTypeName follow the captioned user columns
			' but are hidden, with no caption, PermissionType.Read and no group string.
			Grid_Columns.SalesPersonUserDisplayName =
					New GridColumn(Project_List.Fields.SALESPERSONUSERDISPLAYNAME, ColumnType.Bound, Nothing,
								   Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False,
								   False)
			Grid_Columns.WorkflowTypeName =
					New GridColumn(Project_List.Fields.WORKFLOWTYPENAME, ColumnType.Bound, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			' Two formats are passed. The custom one groups thousands and keeps up to three
			' decimals, so 12345.6789 shows as 12,345.679 and 3 shows as 3. "g3" keeps three
			' significant digits, so the same 12345.6789 becomes 1.23E+04 and 3.14159 becomes
			' 3.14.
			Grid_Columns.InHouseDays =
					New GridColumn(Project_List.Fields.INHOUSEDAYS, ColumnType.DoubleNumber, "DIH", 90,
								   PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False,
								   Nothing, Nothing, Nothing, "All Projects", Nothing, Nothing, False, Nothing,
								   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing,
								   "#####,###,###,###,##0.###", "g3")
			' The captioned in-house column is InHouseDays ("DIH"). Its KPI status name beside it
			' is hidden. The same split holds for TeamRoleDays ("DIR") and RoleKPIStatusName.
			Grid_Columns.InHouseKPIStatusName =
					New GridColumn(Project_List.Fields.INHOUSEKPISTATUSNAME, ColumnType.Bound, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			' Uses the same pair of formats as InHouseDays, so 12345.6789 gives 12,345.679 under
			' the custom format and 1.23E+04 under g3.
			Grid_Columns.TeamRoleDays =
					New GridColumn(Project_List.Fields.TEAMROLEDAYS, ColumnType.DoubleNumber, "DIR", 90,
								   PinnedColumnPosition.None, PermissionType.Readable, False, False, False, False,
								   Nothing, Nothing, Nothing, "All Projects", Nothing, Nothing, False, Nothing,
								   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing,
								   "#####,###,###,###,##0.###", "g3")
			' This is the last hidden column before the right-pinned block. Everything assigned
			' after it is pinned right.
			Grid_Columns.RoleKPIStatusName =
					New GridColumn(Project_List.Fields.ROLEKPISTATUSNAME, ColumnType.Bound, Nothing, Nothing,
								   PinnedColumnPosition.None, PermissionType.Read, False, False, False, False)
			' Pinned right together with ProjectStatusName and the edit buttons, so the gap stays
			' at the start of the right-hand block. PreSeparator112579 is unpinned and scrolls
			' with the middle columns.
			Grid_Columns.PreSeparator113405 =
					New GridColumn("PreSeparator113405", ColumnType.GridColumnSeparator, Nothing, 5,
								   PinnedColumnPosition.Right, PermissionType.Readable, False, False, False, False,
								   Nothing, Nothing, Nothing)
			' The caption "KPI Status" matches the ProjectStatusID filter label. This is the only
			' captioned data column pinned right, next to the two edit buttons.
			Grid_Columns.ProjectStatusName =
					New GridColumn(Project_List.Fields.PROJECTSTATUSNAME, ColumnType.Bound, "KPI Status", Nothing,
								   PinnedColumnPosition.Right, PermissionType.Readable, False, False, False, False, 30,
								   Nothing, Nothing, "All Projects")
			' The last argument reads Grid_Columns.HasLegacyProject at this point. That column
			' must be assigned above this line. If it were moved below, Nothing would be passed on
			' the first New, or the previous instance's column on a later one.
			Grid_Columns.EditLegacyProjectButton =
					New GridColumn("GRID_EDITLEGACYPROJECTBUTTON", ColumnType.Button, "Legacy >>", 75,
								   PinnedColumnPosition.Right, PermissionType.Write, False, False, False, False, Nothing,
								   Nothing, Nothing, "Legacy Projects", Nothing, Nothing, False, Nothing,
								   ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing,
								   Grid_Columns.HasLegacyProject)
			' The two edit buttons take their own group strings, "Projects" and "Legacy Projects",
			' rather than "All Projects". Their access is therefore set apart from the rest of the
			' grid.
			Grid_Columns.EditProjectButton =
					New GridColumn("GRID_EDITPROJECTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right,
								   PermissionType.Write, True, False, False, False, Nothing, Nothing, Nothing,
								   "Projects")

			' Every Grid_Columns property is assigned before the grid is handed
			' GetType(Grid_Columns), so anything the grid reads from that type here is already
			' set. The "All Projects" string matches the group used by the tab and the displayed
			' columns.
			Me.Grid = New Grid("Grid", GetType(Grid_Columns), Project_List.Fields.PROJECTID, PermissionType.Write, False, False, True, False, False, False, "All Projects", False, Nothing, Nothing, Nothing, False, False)
			' Tabs
			Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")
			' configuration is stored in _cfg without a check for Nothing and is passed on here as
			' is.
			Me.Tabs.UseCustomKeyHandlers(_cfg)


		End Sub

#End Region

	End Class

End Namespace
