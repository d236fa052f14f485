Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Layout.TabPages
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Forms
Imports RalnoRo.WinForms.Extensions
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.ControlLinks
Imports RalnoRo.WinForms
Imports Telerik.WinControls.UI

Namespace DBUser.Details
	Public Class Fields
		Implements IFields

#Region " TRAITS "

		Private ReadOnly _cfg As Configuration

		Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

		Public Property AppScreenID As Int32? = 4116


		Public Property Tabs As TabStrip
		Public Property MainTab As Tab
		Public Property DBUserTeamRoleTab As Tab
		Public Property TeamLeaveAllowanceTab As Tab

		Public Property MainSaveButton As Controls.Buttons.Button
		Public Property MainCancelButton As Controls.Buttons.Button
		Public Property DBUserTeamRoleSaveButton As Controls.Buttons.Button
		Public Property DBUserTeamRoleCancelButton As Controls.Buttons.Button
		Public Property TeamLeaveAllowanceSaveButton As Controls.Buttons.Button
		Public Property TeamLeaveAllowanceCancelButton As Controls.Buttons.Button
		Public Property DeleteButton As Controls.Buttons.Button

		Public Property DBUserID As Int32? = Nothing
		Public Property PrevDBUserID As Int32? = Nothing

#End Region


#Region " Constructor/Destructor "

		Public Sub New(ByVal configuration As Configuration)

			_cfg = configuration

			HeaderPanelTitleLabel = New Controls.Labels.Label With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.Caption = "User Details"
			}

			HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
				.Font = StyleHelper.GetFont(12, False, False),
				.ForeColor = Color.Yellow
			}

			HeaderPanelUserInfoLabel = New Controls.Labels.Label With {
				.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
				.AutoSize = False,
				.Font = StyleHelper.GetFont(8.25F, False, False),
				.ForeColor = Color.White,
				.TextAlignment = ContentAlignment.TopRight
			}

			MainTab = New Tab With {.Name = "Main", .Caption = "Main Details"}
			MainTab.ControlPermissions.SecurityGroup = "User Admin"


			MainCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
			MainSaveButton = New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			MainSaveButton.ControlPermissions.SecurityGroup = "User Admin"

			DBUserTeamRoleTab = New Tab With {.Name = "DBUserTeamRole", .Caption = "Team Roles"}
			DBUserTeamRoleTab.ControlPermissions.SecurityGroup = "User Admin"

			DBUserTeamRoleCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
			DBUserTeamRoleSaveButton = New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			DBUserTeamRoleSaveButton.ControlPermissions.SecurityGroup = "User Admin"

			TeamLeaveAllowanceTab = New Tab With {.Name = "TeamLeaveAllowance", .Caption = "Leave Allowances"}
			TeamLeaveAllowanceTab.ControlPermissions.SecurityGroup = "User Leave Allowance"

			TeamLeaveAllowanceCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
			TeamLeaveAllowanceSaveButton = New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			TeamLeaveAllowanceSaveButton.ControlPermissions.SecurityGroup = "User Leave Allowance"

			DeleteButton = New Controls.Buttons.Button With {.Caption = "Delete User", .Name = "Delete", .Height = 29, .IsDataAction = True}
			DeleteButton.ControlPermissions.SecurityGroup = "System"


			AlternativeLeaveApproverUIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "AlternativeLeaveApproverUIDComboBox", .Height = 23}
			AlternativeLeaveApproverUIDComboBox.ControlPermissions.SecurityGroup = "User Admin"
			AlternativeLeaveApproverUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			AlternativeLeaveApproverUIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Alternative Approver:"}
			AlternativeLeaveApproverUIDComboBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			AssignedProjectCountTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Int32) With {.Name = "AssignedProjectCountTextBox", .FormatString = "n0", .Height = 23}
			AssignedProjectCountTextBox.ControlPermissions.SecurityGroup = "User Admin"
			AssignedProjectCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			AssignedProjectCountTextBox_Label = New Controls.Labels.Label With {.Caption = "Projects Assigned:"}
			AssignedProjectCountTextBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			CAFNoTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "CAFNoTextBox", .MaxLength = 12, .Height = 23}
			CAFNoTextBox.ControlPermissions.SecurityGroup = "User Admin"
			CAFNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			CAFNoTextBox_Label = New Controls.Labels.Label With {.Caption = "CAF Number:"}
			CAFNoTextBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			CCHReportNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "CCHReportNameTextBox", .MaxLength = 50, .Height = 23}
			CCHReportNameTextBox.ControlPermissions.SecurityGroup = "User Admin"
			CCHReportNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			CCHReportNameTextBox_Label = New Controls.Labels.Label With {.Caption = "CCH Report Name:"}
			CCHReportNameTextBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			CoachUIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "CoachUIDComboBox", .Height = 23}
			CoachUIDComboBox.ControlPermissions.SecurityGroup = "User Admin"
			CoachUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			CoachUIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Coach:"}
			CoachUIDComboBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			CPANoTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "CPANoTextBox", .MaxLength = 25, .Height = 23}
			CPANoTextBox.ControlPermissions.SecurityGroup = "User Admin"
			CPANoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			CPANoTextBox_Label = New Controls.Labels.Label With {.Caption = "EA/CPA Number:"}
			CPANoTextBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			DisplayNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "DisplayNameTextBox", .IsRequired = True, .MaxLength = 152, .Height = 23}
			DisplayNameTextBox.ControlPermissions.SecurityGroup = "User Admin"
			DisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			DisplayNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Name: *"}
			DisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			EmailAddressTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "EmailAddressTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
			EmailAddressTextBox.ControlPermissions.SecurityGroup = "User Admin"
			EmailAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			EmailAddressTextBox_Label = New Controls.Labels.Label With {.Caption = "Email Address: *"}
			EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			EndDateDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "EndDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
			EndDateDatePicker.ControlPermissions.SecurityGroup = "User Admin"
			EndDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			EndDateDatePicker_Label = New Controls.Labels.Label With {.Caption = "End Date:"}
			EndDateDatePicker_Label.ControlPermissions.SecurityGroup = "User Admin"

			HasTwoFactorCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "HasTwoFactorCheckBox", .Height = 23}
			HasTwoFactorCheckBox.ControlPermissions.SecurityGroup = "Admin"
			HasTwoFactorCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			HasTwoFactorCheckBox_Label = New Controls.Labels.Label With {.Caption = "Two Factor?:"}
			HasTwoFactorCheckBox_Label.ControlPermissions.SecurityGroup = "Admin"

			IsActiveCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsActiveCheckBox", .Height = 23}
			IsActiveCheckBox.ControlPermissions.SecurityGroup = "User Admin"
			IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			IsActiveCheckBox_Label = New Controls.Labels.Label With {.Caption = "Active?:"}
			IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			IsLeaveApproverCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsLeaveApproverCheckBox", .Height = 23}
			IsLeaveApproverCheckBox.ControlPermissions.SecurityGroup = "User Admin"
			IsLeaveApproverCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			IsLeaveApproverCheckBox_Label = New Controls.Labels.Label With {.Caption = "Is a Leave Approver?:"}
			IsLeaveApproverCheckBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			IsWorkingTodayOrTomorrowCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsWorkingTodayOrTomorrowCheckBox", .Height = 23}
			IsWorkingTodayOrTomorrowCheckBox.ControlPermissions.SecurityGroup = "User Admin"
			IsWorkingTodayOrTomorrowCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			IsWorkingTodayOrTomorrowCheckBox_Label = New Controls.Labels.Label With {.Caption = "Working Today or Tomorrow?:"}
			IsWorkingTodayOrTomorrowCheckBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			JobTitleIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "JobTitleIDComboBox", .IsRequired = True, .Height = 23}
			JobTitleIDComboBox.ControlPermissions.SecurityGroup = "User Admin"
			JobTitleIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			JobTitleIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Job Title: *"}
			JobTitleIDComboBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			LeaveApproverUIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "LeaveApproverUIDComboBox", .IsRequired = True, .Height = 23}
			LeaveApproverUIDComboBox.ControlPermissions.SecurityGroup = "User Admin"
			LeaveApproverUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			LeaveApproverUIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Leave Approver: *"}
			LeaveApproverUIDComboBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			LocationIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "LocationIDComboBox", .IsRequired = True, .Height = 23}
			LocationIDComboBox.ControlPermissions.SecurityGroup = "User Admin"
			LocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			LocationIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Work Location: *"}
			LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			NextWorkingDateTextBox = New Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?) With {.Name = "NextWorkingDateTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
			NextWorkingDateTextBox.ControlPermissions.SecurityGroup = "User Admin"
			NextWorkingDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			NextWorkingDateTextBox_Label = New Controls.Labels.Label With {.Caption = "Next Day at Work:"}
			NextWorkingDateTextBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			PhoneNoTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "PhoneNoTextBox", .MaxLength = 14, .Height = 23}
			PhoneNoTextBox.ControlPermissions.SecurityGroup = "User Admin"
			PhoneNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			PhoneNoTextBox_Label = New Controls.Labels.Label With {.Caption = "Phone No:"}
			PhoneNoTextBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			PTINNoTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "PTINNoTextBox", .MaxLength = 9, .Height = 23}
			PTINNoTextBox.ControlPermissions.SecurityGroup = "User Admin"
			PTINNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			PTINNoTextBox_Label = New Controls.Labels.Label With {.Caption = "PTIN Number:"}
			PTINNoTextBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			StartDateDatePicker = New Controls.DateTimePickers.DatePicker With {.Name = "StartDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
			StartDateDatePicker.ControlPermissions.SecurityGroup = "User Admin"
			StartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			StartDateDatePicker_Label = New Controls.Labels.Label With {.Caption = "Start Date: *"}
			StartDateDatePicker_Label.ControlPermissions.SecurityGroup = "User Admin"

			UserGroupIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "UserGroupIDComboBox", .IsRequired = True, .Height = 23}
			UserGroupIDComboBox.ControlPermissions.SecurityGroup = "User Admin"
			UserGroupIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			UserGroupIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Group: *"}
			UserGroupIDComboBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			UserInitialsTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "UserInitialsTextBox", .IsRequired = True, .MaxLength = 4, .Height = 23}
			UserInitialsTextBox.ControlPermissions.SecurityGroup = "User Admin"
			UserInitialsTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			UserInitialsTextBox_Label = New Controls.Labels.Label With {.Caption = "User Initials: *"}
			UserInitialsTextBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			UserNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "UserNameTextBox", .IsRequired = True, .MaxLength = 25, .Height = 23}
			UserNameTextBox.ControlPermissions.SecurityGroup = "User Admin"
			UserNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			UserNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Username: *"}
			UserNameTextBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			UserRoleIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "UserRoleIDComboBox", .IsRequired = True, .Height = 23}
			UserRoleIDComboBox.ControlPermissions.SecurityGroup = "User Admin"
			UserRoleIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			UserRoleIDComboBox_Label = New Controls.Labels.Label With {.Caption = "TT User Rights: *"}
			UserRoleIDComboBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			WorkingHoursTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Int32) With {.Name = "WorkingHoursTextBox", .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
			WorkingHoursTextBox.ControlPermissions.SecurityGroup = "User Admin"
			WorkingHoursTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			WorkingHoursTextBox_Label = New Controls.Labels.Label With {.Caption = "Standard Working Hours:"}
			WorkingHoursTextBox_Label.ControlPermissions.SecurityGroup = "User Admin"

			WorkPatternIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "WorkPatternIDComboBox", .IsRequired = True, .Height = 23}
			WorkPatternIDComboBox.ControlPermissions.SecurityGroup = "User Admin"
			WorkPatternIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			WorkPatternIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Working Pattern: *"}
			WorkPatternIDComboBox_Label.ControlPermissions.SecurityGroup = "User Admin"




			' DBUserTeamRole DBUserTeamRoleGrid
			DBUserTeamRoleGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			DBUserTeamRoleGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			DBUserTeamRoleGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			DBUserTeamRoleGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			DBUserTeamRoleGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			DBUserTeamRoleGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			DBUserTeamRoleGrid_Columns.DBUserID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.DBUserTeamRole.Fields.DBUSERID, Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			DBUserTeamRoleGrid_Columns.DBUserTeamRoleID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.DBUserTeamRole.Fields.DBUSERTEAMROLEID, Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			DBUserTeamRoleGrid_Columns.TaxAuthorityID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.DBUserTeamRole.Fields.TAXAUTHORITYID, Controls.Grids.ColumnType.ComboBox, "Tax Authority", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, True, True, Nothing, Nothing, Nothing, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, TELRAREL.Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYID, TELRAREL.Common.DAL.Silos.TaxAuthority.Fields.TAXAUTHORITYNAME, Nothing, Nothing, Nothing, Nothing)
			DBUserTeamRoleGrid_Columns.TeamRoleID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.DBUserTeamRole.Fields.TEAMROLEID, Controls.Grids.ColumnType.ComboBox, "Team Role", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, True, True, Nothing, Nothing, Nothing, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, TELRAREL.Common.DAL.Silos.TeamRole.Fields.TEAMROLEID, TELRAREL.Common.DAL.Silos.TeamRole.Fields.TEAMROLENAME, Nothing, Nothing, Nothing, Nothing)
			DBUserTeamRoleGrid_Columns.MaxProjectComplexityID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.DBUserTeamRole.Fields.MAXPROJECTCOMPLEXITYID, Controls.Grids.ColumnType.ComboBox, "Max" & vbCrLf & "Complexity", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, True, Nothing, Nothing, Nothing, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, TELRAREL.Common.DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYID, TELRAREL.Common.DAL.Silos.ProjectComplexity.Fields.PROJECTCOMPLEXITYNAME, Nothing, Nothing, Nothing, Nothing)
			DBUserTeamRoleGrid_Columns.TargetWorkloadPercent = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.DBUserTeamRole.Fields.TARGETWORKLOADPERCENT, Controls.Grids.ColumnType.TextBox, "Target" & vbCrLf & "Workload (%)", 90, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, False, Nothing, 0, 1.0E+11, "User Admin",
				Controls.Grids.ColumnSummaryType.Sum, "p1", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "p1", "p1", Nothing)
			DBUserTeamRoleGrid_Columns.DeleteButton = New Controls.Grids.GridColumn("DBUSERTEAMROLEGRID_DELETEBUTTON", Controls.Grids.ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, True, False, False, Nothing, Nothing, Nothing, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			DBUserTeamRoleGrid = New Controls.Grids.Grid("DBUserTeamRoleGrid", GetType(DBUserTeamRoleGrid_Columns), TELRAREL.Common.DAL.Silos.DBUserTeamRole.Fields.DBUSERTEAMROLEID, PermissionType.ReadWrite, False, False, False, False, False, False,
				"User Admin", True, Nothing, Nothing, Nothing, False, False)


			' TeamLeaveAllowance TeamLeaveAllowanceGrid
			TeamLeaveAllowanceGrid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.System, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.System, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.DBUserID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.DBUSERID, Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.LocationID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.LOCATIONID, Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.TeamLeaveAllowanceID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.TEAMLEAVEALLOWANCEID, Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.TrafficLightID = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.TRAFFICLIGHTID, Controls.Grids.ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.LeaveYear = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.LEAVEYEAR, Controls.Grids.ColumnType.TextBox, "Year", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
			TeamLeaveAllowanceGrid_Columns.LeaveAllowance = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.LEAVEALLOWANCE, Controls.Grids.ColumnType.TextBox, "Vacation" & vbCrLf & "Allowance", 60, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, True, Nothing, 0, 2000000000, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			TeamLeaveAllowanceGrid_Columns.TeamHolidayAllowance = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.TEAMHOLIDAYALLOWANCE, Controls.Grids.ColumnType.TextBox, "Public Holiday" & vbCrLf & "Allowance", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			TeamLeaveAllowanceGrid_Columns.TotalLeaveAllowance = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.TOTALLEAVEALLOWANCE, Controls.Grids.ColumnType.TextBox, "Total Leave" & vbCrLf & "Allowance", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			TeamLeaveAllowanceGrid_Columns.PreSeparator113408 = New Controls.Grids.GridColumn("PreSeparator113408", Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.ApprovedLeaveDays = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.APPROVEDLEAVEDAYS, Controls.Grids.ColumnType.TextBox, "Approved" & vbCrLf & "Leave Days", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			TeamLeaveAllowanceGrid_Columns.RemainingLeaveAllowance = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.REMAININGLEAVEALLOWANCE, Controls.Grids.ColumnType.TextBox, "Remaining Leave" & vbCrLf & "Allowance", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			TeamLeaveAllowanceGrid_Columns.PreSeparator113415 = New Controls.Grids.GridColumn("PreSeparator113415", Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.SickLeaveAllowance = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.SICKLEAVEALLOWANCE, Controls.Grids.ColumnType.TextBox, "Sick Leave" & vbCrLf & "Allowance", 60, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, True, Nothing, 0, 2000000000, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			TeamLeaveAllowanceGrid_Columns.PreSeparator113409 = New Controls.Grids.GridColumn("PreSeparator113409", Controls.Grids.ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.ApprovedSickDays = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.APPROVEDSICKDAYS, Controls.Grids.ColumnType.TextBox, "Approved" & vbCrLf & "Sick Days", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			TeamLeaveAllowanceGrid_Columns.RemainingSickLeaveAllowance = New Controls.Grids.GridColumn(TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.REMAININGSICKLEAVEALLOWANCE, Controls.Grids.ColumnType.TextBox, "Remaining Sick" & vbCrLf & "Leave Allowance", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "User Admin",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

			Dim teamLeaveMenuItem, publicHolidayMenuItem As Controls.Grids.DropDownButtonMenuItem
			teamLeaveMenuItem = New Controls.Grids.DropDownButtonMenuItem("TEAMLEAVEALLOWANCEGRID_VIEWTEAMLEAVEBUTTON", "Team Leave >>", Nothing, "GridDropdownButton", "Team Leave", True, False, Controls.Grids.DropDownButtonMenuItemType.Button, Nothing, Nothing)
			publicHolidayMenuItem = New Controls.Grids.DropDownButtonMenuItem("TEAMLEAVEALLOWANCEGRID_VIEWTEAMHOLIDAYBUTTON", "Public Holidays >>", Nothing, "GridDropdownButton", "User Data Admin", False, False, Controls.Grids.DropDownButtonMenuItemType.Button, Nothing, Nothing)
			TeamLeaveAllowanceGrid_Columns.GridDropdownButton = New Controls.Grids.GridColumn("GridDropdownButton", Controls.Grids.ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access",
				Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of Controls.Grids.DropDownButtonMenuItem) From {teamLeaveMenuItem, publicHolidayMenuItem}, Nothing, Nothing, Nothing)

			TeamLeaveAllowanceGrid = New Controls.Grids.Grid("TeamLeaveAllowanceGrid", GetType(TeamLeaveAllowanceGrid_Columns), TELRAREL.Common.DAL.Silos.TeamLeaveAllowance.Fields.LEAVEYEAR, PermissionType.ReadWrite, False, False, True, False, False, False,
				"User Leave Allowance", False, Nothing, Nothing, Nothing, False, False)


			Tabs = New TabStrip(New List(Of Tab)({MainTab, DBUserTeamRoleTab, TeamLeaveAllowanceTab}), "Main")
			Tabs.UseCustomKeyHandlers(_cfg)
		End Sub


#End Region


#Region " CONTROLS "

		Public Property AlternativeLeaveApproverUIDComboBox As Controls.ComboBoxes.ComboBox
		Public Property AlternativeLeaveApproverUIDComboBox_Label As Controls.Labels.Label
		Public Property AssignedProjectCountTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Int32)
		Public Property AssignedProjectCountTextBox_Label As Controls.Labels.Label
		Public Property CAFNoTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property CAFNoTextBox_Label As Controls.Labels.Label
		Public Property CCHReportNameTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property CCHReportNameTextBox_Label As Controls.Labels.Label
		Public Property CoachUIDComboBox As Controls.ComboBoxes.ComboBox
		Public Property CoachUIDComboBox_Label As Controls.Labels.Label
		Public Property CPANoTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property CPANoTextBox_Label As Controls.Labels.Label
		Public Property DisplayNameTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property DisplayNameTextBox_Label As Controls.Labels.Label
		Public Property EmailAddressTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property EmailAddressTextBox_Label As Controls.Labels.Label
		Public Property EndDateDatePicker As Controls.DateTimePickers.DatePicker
		Public Property EndDateDatePicker_Label As Controls.Labels.Label
		Public Property HasTwoFactorCheckBox As Controls.CheckBoxes.CheckBox
		Public Property HasTwoFactorCheckBox_Label As Controls.Labels.Label
		Public Property IsActiveCheckBox As Controls.CheckBoxes.CheckBox
		Public Property IsActiveCheckBox_Label As Controls.Labels.Label
		Public Property IsLeaveApproverCheckBox As Controls.CheckBoxes.CheckBox
		Public Property IsLeaveApproverCheckBox_Label As Controls.Labels.Label
		Public Property IsWorkingTodayOrTomorrowCheckBox As Controls.CheckBoxes.CheckBox
		Public Property IsWorkingTodayOrTomorrowCheckBox_Label As Controls.Labels.Label
		Public Property JobTitleIDComboBox As Controls.ComboBoxes.ComboBox
		Public Property JobTitleIDComboBox_Label As Controls.Labels.Label
		Public Property LeaveApproverUIDComboBox As Controls.ComboBoxes.ComboBox
		Public Property LeaveApproverUIDComboBox_Label As Controls.Labels.Label
		Public Property LocationIDComboBox As Controls.ComboBoxes.ComboBox
		Public Property LocationIDComboBox_Label As Controls.Labels.Label
		Public Property NextWorkingDateTextBox As Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?)
		Public Property NextWorkingDateTextBox_Label As Controls.Labels.Label
		Public Property PhoneNoTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property PhoneNoTextBox_Label As Controls.Labels.Label
		Public Property PTINNoTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property PTINNoTextBox_Label As Controls.Labels.Label
		Public Property StartDateDatePicker As Controls.DateTimePickers.DatePicker
		Public Property StartDateDatePicker_Label As Controls.Labels.Label
		Public Property UserGroupIDComboBox As Controls.ComboBoxes.ComboBox
		Public Property UserGroupIDComboBox_Label As Controls.Labels.Label
		Public Property UserInitialsTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property UserInitialsTextBox_Label As Controls.Labels.Label
		Public Property UserNameTextBox As Controls.TextBoxes.NonMaskedTextBox
		Public Property UserNameTextBox_Label As Controls.Labels.Label
		Public Property UserRoleIDComboBox As Controls.ComboBoxes.ComboBox
		Public Property UserRoleIDComboBox_Label As Controls.Labels.Label
		Public Property WorkingHoursTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Int32)
		Public Property WorkingHoursTextBox_Label As Controls.Labels.Label
		Public Property WorkPatternIDComboBox As Controls.ComboBoxes.ComboBox
		Public Property WorkPatternIDComboBox_Label As Controls.Labels.Label

		Public Property DBUserTeamRoleGrid As Controls.Grids.Grid
		Friend Structure DBUserTeamRoleGrid_Columns


			Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
			Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn

			Public Shared Property DBUserID As Controls.Grids.GridColumn
			Public Shared Property DBUserTeamRoleID As Controls.Grids.GridColumn
			Public Shared Property TaxAuthorityID As Controls.Grids.GridColumn
			Public Shared Property TeamRoleID As Controls.Grids.GridColumn
			Public Shared Property MaxProjectComplexityID As Controls.Grids.GridColumn
			Public Shared Property TargetWorkloadPercent As Controls.Grids.GridColumn

			Public Shared Property DeleteButton As Controls.Grids.GridColumn

		End Structure

		Public Property TeamLeaveAllowanceGrid As Controls.Grids.Grid
		Friend Structure TeamLeaveAllowanceGrid_Columns


			Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
			Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
			Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn

			Public Shared Property DBUserID As Controls.Grids.GridColumn
			Public Shared Property LocationID As Controls.Grids.GridColumn
			Public Shared Property TeamLeaveAllowanceID As Controls.Grids.GridColumn
			Public Shared Property TrafficLightID As Controls.Grids.GridColumn
			Public Shared Property LeaveYear As Controls.Grids.GridColumn
			Public Shared Property LeaveAllowance As Controls.Grids.GridColumn
			Public Shared Property TeamHolidayAllowance As Controls.Grids.GridColumn
			Public Shared Property TotalLeaveAllowance As Controls.Grids.GridColumn

			Public Shared Property PreSeparator113408 As Controls.Grids.GridColumn
			Public Shared Property ApprovedLeaveDays As Controls.Grids.GridColumn
			Public Shared Property RemainingLeaveAllowance As Controls.Grids.GridColumn
			Public Shared Property PreSeparator113415 As Controls.Grids.GridColumn
			Public Shared Property SickLeaveAllowance As Controls.Grids.GridColumn
			Public Shared Property PreSeparator113409 As Controls.Grids.GridColumn
			Public Shared Property ApprovedSickDays As Controls.Grids.GridColumn
			Public Shared Property RemainingSickLeaveAllowance As Controls.Grids.GridColumn

			Public Shared Property GridDropdownButton As Controls.Grids.GridColumn

		End Structure

#End Region

	End Class

End Namespace
