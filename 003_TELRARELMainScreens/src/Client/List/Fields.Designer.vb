Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout
Imports Microsoft.VisualBasic
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports System.Drawing
Imports Telerik.WinControls.UI
Imports ClientListFields = TELRAREL.Common.DAL.Silos.Client_List.Fields

Namespace Client.List


	Public Class Fields
		Implements IFields

		Private ReadOnly _cfg As Configuration

#Region " Labels "

#Region " Header "

		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region " Filter Panel "

		Public Property FilterPanelClearButton As Button
		Public Property FilterPanelFilterButton As Button
		Public Property FilterPanelExpandedFilterLabel As Label
		Public Property FilterPanelCollapsedFilterLabel As Label
		Public Property FilterPanelCollapseButton As Button
		Public Property FilterPanelExpandButton As Button
		Public Property Filter_ValidationLabel As Label

#End Region

#End Region

#Region " AppScreenID "

		Public Property AppScreenID As Integer? = 4167

#End Region

#Region " Tabs "

		Public Property Tabs As TabStrip
		Public Property GridTab As Tab

#End Region

#Region " Buttons "

		Public Property AddClientButton As Button
		Public Property ExportReportButton As Button

#End Region

#Region " TextBoxes "

#Region " Filters "

		Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
		Public Property DBSearchTextFilterTextBox_Label As Label
#End Region

#End Region

#Region " ComboBoxes "

#Region " Filters "

		Public Property OfficeIDFilterComboBox As ComboBox
		Public Property OfficeIDFilterComboBox_Label As Label
		Public Property AffiliationIDFilterComboBox As ComboBox
		Public Property AffiliationIDFilterComboBox_Label As Label
		Public Property TaxContactUIDFilterComboBox As ComboBox
		Public Property TaxContactUIDFilterComboBox_Label As Label
		Public Property AdminUIDFilterComboBox As ComboBox
		Public Property AdminUIDFilterComboBox_Label As Label
		Public Property SalespersonUIDFilterComboBox As ComboBox
		Public Property SalespersonUIDFilterComboBox_Label As Label

#End Region

#End Region

#Region " CheckBoxes "

#Region " Filters "

		Public Property IsActiveFilterCheckBox As CheckBox
		Public Property IsActiveFilterCheckBox_Label As Label

#End Region

#End Region

#Region " Grid "

		Friend Structure Grid_Columns
			' define the columns to appear on the Grid, if they are not already defined below
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			Public Shared Property AdminUID As GridColumn
			Public Shared Property AffiliationID As GridColumn
			Public Shared Property CanHaveAdminPasswordReset As GridColumn
			Public Shared Property CanHaveTwoFactorAuthenticatorEmail As GridColumn
			Public Shared Property ClientID As GridColumn
			Public Shared Property DBUserID As GridColumn
			Public Shared Property DisplayName As GridColumn
			Public Shared Property IsActive As GridColumn
			Public Shared Property IsNotVerified As GridColumn
			Public Shared Property OfficeID As GridColumn
			Public Shared Property SalesPersonUID As GridColumn
			Public Shared Property TaxContactUID As GridColumn
			Public Shared Property TrafficLightID As GridColumn

			Public Shared Property ClientName As GridColumn
			Public Shared Property ClientRef As GridColumn
			Public Shared Property EmailAddress As GridColumn
			Public Shared Property PreSeparator112073 As GridColumn
			Public Shared Property OfficeName As GridColumn
			Public Shared Property AffiliationName As GridColumn
			Public Shared Property TaxContactUserDisplayName As GridColumn
			Public Shared Property AdminUserDisplayName As GridColumn
			Public Shared Property SalesPersonUserDisplayName As GridColumn
			Public Shared Property PreSeparator113486 As GridColumn
			Public Shared Property HasUser As GridColumn
			Public Shared Property HasTwoFactor As GridColumn
			Public Shared Property PreSeparator112074 As GridColumn
			Public Shared Property ProjectCount As GridColumn
			Public Shared Property TaxReturnCount As GridColumn
			Public Shared Property LegacyProjectCount As GridColumn
			Public Shared Property PreSeparator130339 As GridColumn
			Public Shared Property UserStatusName As GridColumn
			Public Shared Property EditClientButton As GridColumn
			Public Shared Property GridDropdownButton As GridColumn
		End Structure
		Public Property Grid As Grid

#End Region

		Public Sub New(configuration As Configuration)
			_cfg = configuration

#Region " Labels "

#Region " Header Panel "

			HeaderPanelTitleLabel = New Label() With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.Caption = "Clients"
			}

			HeaderPanelSubTitleLabel = New Label() With {
				.Font = StyleHelper.GetFont(12, False, False),
				.ForeColor = Color.Yellow
			}

			HeaderPanelUserInfoLabel = New Label() With {
				.Caption = $"{WFSV.CurrentUser.DisplayName} - {WFSV.CurrentUser.UserRole}",
				.AutoSize = False,
				.Font = StyleHelper.GetFont(8.25F, False, False),
				.ForeColor = Color.White,
				.TextAlignment = ContentAlignment.TopRight
			}

#End Region

#Region " Filter Panel "

			FilterPanelExpandedFilterLabel = New Label() With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White
			}
			FilterPanelCollapsedFilterLabel = New Label() With {
				.Caption = "Filters",
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.TextOrientation = System.Windows.Forms.Orientation.Vertical
			}
			FilterPanelCollapseButton = New Button() With {
				.Caption = "<<",
				.Height = 29
			}
			FilterPanelExpandButton = New Button() With {
				.Caption = ">>",
				.Height = 29
			}
			FilterPanelFilterButton = New Button() With {
				.Caption = "&Filter",
				.Height = 29
			}
			FilterPanelClearButton = New Button() With {
				.Caption = "C&lear",
				.Height = 29
			}
			Filter_ValidationLabel = New Label() With {
				.Caption = "",
				.Font = StyleHelper.GetFont(8, True, False),
				.ForeColor = Color.FromArgb(255, 247, 91)
			}

			FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
			FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None

			Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

#End Region

#End Region

#Region " Tabs "

			GridTab = New Tab With {
				.Name = "Grid",
				.Caption = "Clients"
			}
			GridTab.ControlPermissions.SecurityGroup = "Clients Basic Info"

#End Region

#Region " Buttons "

			AddClientButton = New Button With {
				.Caption = "&Add Client",
				.Name = "AddClient",
				.Height = 29,
				.IsDataAction = True
			}
			AddClientButton.ControlPermissions.SecurityGroup = "Clients Full Info"
			ExportReportButton = New Button With {
				.Caption = "E&xport to Excel",
				.Name = "ExportReport",
				.Height = 29,
				.IsDataAction = False
			}
			ExportReportButton.ControlPermissions.SecurityGroup = "Clients Basic Info"

#End Region

#Region " Textboxes "

#Region " Filters "

			DBSearchTextFilterTextBox = New NonMaskedTextBox With {
				.Name = "DBSearchTextFilterTextBox",
				.IsFilter = True,
				.Height = 23
			}
			DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
			DBSearchTextFilterTextBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Search:"
			}
			DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

#End Region

#End Region

#Region " Combobox "

#Region " Filters "

			OfficeIDFilterComboBox = New ComboBox With {
				.Name = "OfficeIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}

			OfficeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
			OfficeIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Office:"
			}

			OfficeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			AffiliationIDFilterComboBox = New ComboBox With {
				.Name = "AffiliationIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}

			AffiliationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
			AffiliationIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Company:"
			}

			AffiliationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			TaxContactUIDFilterComboBox = New ComboBox With {
				.Name = "TaxContactUIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}

			TaxContactUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
			TaxContactUIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Tax Contact / Coordinator:"
			}

			TaxContactUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			AdminUIDFilterComboBox = New ComboBox With {
				.Name = "AdminUIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}

			AdminUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
			AdminUIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Admin:"
			}

			AdminUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

			SalespersonUIDFilterComboBox = New ComboBox With {
				.Name = "SalespersonUIDFilterComboBox",
				.IsFilter = True,
				.Height = 23
			}

			SalespersonUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
			SalespersonUIDFilterComboBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Salesperson:"
			}

			SalespersonUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

#End Region

#End Region

#Region " Checkboxes "

#Region " Filters "

			IsActiveFilterCheckBox = New CheckBox With {
				.Name = "IsActiveFilterCheckBox",
				.IsFilter = True,
				.Height = 23
			}

			IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.None
			IsActiveFilterCheckBox_Label = New Label With {
				.IsFilterLabel = True,
				.ForeColor = Color.White,
				.Caption = "Active?:"
			}

			IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

#End Region

#End Region

#Region " Grid "

#Region " Columns "

			' define the colums structure to auto-populate columns on the grid
			Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.All, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.All, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.All, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.All, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.All, Nothing, 21, PinnedColumnPosition.Left, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.All, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.AdminUID = New GridColumn(ClientListFields.ADMINUID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AffiliationID = New GridColumn(ClientListFields.AFFILIATIONID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.CanHaveAdminPasswordReset = New GridColumn(ClientListFields.CANHAVEADMINPASSWORDRESET, ColumnType.Bit, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.CanHaveTwoFactorAuthenticatorEmail = New GridColumn(ClientListFields.CANHAVETWOFACTORAUTHENTICATOREMAIL, ColumnType.Bit, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientID = New GridColumn(ClientListFields.CLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.DBUserID = New GridColumn(ClientListFields.DBUSERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.DisplayName = New GridColumn(ClientListFields.DISPLAYNAME, ColumnType.All, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsActive = New GridColumn(ClientListFields.ISACTIVE, ColumnType.Bit, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.IsNotVerified = New GridColumn(ClientListFields.ISNOTVERIFIED, ColumnType.Bit, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.OfficeID = New GridColumn(ClientListFields.OFFICEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SalesPersonUID = New GridColumn(ClientListFields.SALESPERSONUID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TaxContactUID = New GridColumn(ClientListFields.TAXCONTACTUID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TrafficLightID = New GridColumn(ClientListFields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.All,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.ClientName = New GridColumn(ClientListFields.CLIENTNAME, ColumnType.All, "Client Name", Nothing, PinnedColumnPosition.None, PermissionType.View,
				False, False, False, False, 127, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ClientRef = New GridColumn(ClientListFields.CLIENTREF, ColumnType.All, "Client ID", Nothing, PinnedColumnPosition.None, PermissionType.View,
				False, False, False, False, 16, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.EmailAddress = New GridColumn(ClientListFields.EMAILADDRESS, ColumnType.All, "Email Address", Nothing, PinnedColumnPosition.None, PermissionType.View,
				False, False, False, False, 50, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			' define the colums structure to pad the original UI on the grid
			Grid_Columns.PreSeparator112073 = New GridColumn("PreSeparator112073", ColumnType.Padding, Nothing, 5, PinnedColumnPosition.None, PermissionType.View,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.OfficeName = New GridColumn(ClientListFields.OFFICENAME, ColumnType.All, "Office", Nothing, PinnedColumnPosition.None, PermissionType.View,
				False, False, False, False, 25, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AffiliationName = New GridColumn(ClientListFields.AFFILIATIONNAME, ColumnType.All, "Company", Nothing, PinnedColumnPosition.None, PermissionType.View,
				False, False, False, False, 35, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.TaxContactUserDisplayName = New GridColumn(ClientListFields.TAXCONTACTUSERDISPLAYNAME, ColumnType.All, "Tax Contact" & vbCrLf & "/ Coordinator", Nothing, PinnedColumnPosition.None, PermissionType.View,
				False, False, False, False, 152, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.AdminUserDisplayName = New GridColumn(ClientListFields.ADMINUSERDISPLAYNAME, ColumnType.All, "Admin", Nothing, PinnedColumnPosition.None, PermissionType.View,
				False, False, False, False, 152, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.SalesPersonUserDisplayName = New GridColumn(ClientListFields.SALESPERSONUSERDISPLAYNAME, ColumnType.All, "Salesperson", Nothing, PinnedColumnPosition.None, PermissionType.View,
				False, False, False, False, 152, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Grid_Columns.PreSeparator113486 = New GridColumn("PreSeparator113486", ColumnType.Padding, Nothing, 5, PinnedColumnPosition.None, PermissionType.View,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasUser = New GridColumn(ClientListFields.HASUSER, ColumnType.Bit, "Web" & vbCrLf & "User?", 60, PinnedColumnPosition.None, PermissionType.View,
				False, False, False, False, Nothing, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.HasTwoFactor = New GridColumn(ClientListFields.HASTWOFACTOR, ColumnType.Bit, "Two" & vbCrLf & "Factor?", 60, PinnedColumnPosition.None, PermissionType.View,
				False, False, False, False, Nothing, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.PreSeparator112074 = New GridColumn("PreSeparator112074", ColumnType.Padding, Nothing, 5, PinnedColumnPosition.Right, PermissionType.View,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.ProjectCount = New GridColumn(ClientListFields.PROJECTCOUNT, ColumnType.Integer, "No of" & vbCrLf & "Projects", 60, PinnedColumnPosition.Right, PermissionType.View,
				False, False, False, False, Nothing, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.TaxReturnCount = New GridColumn(ClientListFields.TAXRETURNCOUNT, ColumnType.Integer, "No of" & vbCrLf & "TDO", 60, PinnedColumnPosition.Right, PermissionType.View,
				False, False, False, False, Nothing, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

			Grid_Columns.LegacyProjectCount = New GridColumn(ClientListFields.LEGACYPROJECTCOUNT, ColumnType.Integer, "No of " & vbCrLf & "Legacy Projects", 60, PinnedColumnPosition.Right, PermissionType.View,
				False, False, False, False, Nothing, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
			Grid_Columns.PreSeparator130339 = New GridColumn("PreSeparator130339", ColumnType.Padding, Nothing, 5, PinnedColumnPosition.Right, PermissionType.View,
				False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.UserStatusName = New GridColumn(ClientListFields.USERSTATUSNAME, ColumnType.All, "User Status", Nothing, PinnedColumnPosition.Right, PermissionType.View,
				False, False, False, False, 50, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
			Grid_Columns.EditClientButton = New GridColumn("GRID_EDITCLIENTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.None,
				True, False, False, False, Nothing, Nothing, Nothing, "Clients Basic Info", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

			Dim uiaViewTaxReturnButtonMenuItem As New DropDownButtonMenuItem(
				"GRID_VIEWTAXRETURNBUTTON", "TDO Submissions >>", Nothing, "GridDropdownButton", "TDO Submissions",
				False, False, DropDownButtonMenuItemType.Item, Nothing, Nothing)
			Dim uiaViewProjectButtonMenuItem As New DropDownButtonMenuItem(
				"GRID_VIEWPROJECTBUTTON", "Projects >>", Nothing, "GridDropdownButton", "All Projects",
				False, False, DropDownButtonMenuItemType.Item, Nothing, Nothing)
			Dim uiaViewLegacyProjectButtonMenuItem As New DropDownButtonMenuItem(
				"GRID_VIEWLEGACYPROJECTBUTTON", "Legacy Projects >>", Nothing, "GridDropdownButton", "Legacy Projects",
				False, False, DropDownButtonMenuItemType.Item, Nothing, Nothing)

			Dim uiaEmailVerifyRequestButtonMenuItem As New DropDownButtonMenuItem(
				"GRID_EMAILVERIFYREQUESTBUTTON", "Resend Verification Email", Nothing, "GridDropdownButton", "Clients Basic Info",
				False, True, DropDownButtonMenuItemType.Item, Nothing, Grid_Columns.IsNotVerified)
			Dim uiaVerifyDBUserButtonMenuItem As New DropDownButtonMenuItem(
				"GRID_DBUSER_ISVERIFIEDBUTTON", "Verify Client Email Address", Nothing, "GridDropdownButton", "Admin",
				False, True, DropDownButtonMenuItemType.Item, Nothing, Grid_Columns.IsNotVerified)
			Dim uiaResetPasswordButtonMenuItem As New DropDownButtonMenuItem(
				"GRID_RESETPASSWORDBUTTON", "Reset Password", Nothing, "GridDropdownButton", "Clients Basic Info",
				False, True, DropDownButtonMenuItemType.Item, Nothing, Grid_Columns.CanHaveAdminPasswordReset)
			Dim uiaTwoFactorResendButtonMenuItem As New DropDownButtonMenuItem(
				"GRID_RESENDTWOFACTORSETUPEMAILBUTTON", "Resend Two Factor Authentication Setup", Nothing, "GridDropdownButton", "Clients Basic Info",
				False, True, DropDownButtonMenuItemType.Item, Nothing, Grid_Columns.CanHaveTwoFactorAuthenticatorEmail)

			Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.None,
				False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing,
				ContentAlignment.MiddleLeft, Nothing, Nothing,
				New Generic.List(Of DropDownButtonMenuItem) From {
					uiaViewTaxReturnButtonMenuItem,
					uiaViewProjectButtonMenuItem,
					uiaViewLegacyProjectButtonMenuItem,
					uiaEmailVerifyRequestButtonMenuItem,
					uiaVerifyDBUserButtonMenuItem,
					uiaResetPasswordButtonMenuItem,
					uiaTwoFactorResendButtonMenuItem
				},
				Nothing, Nothing, Nothing)

			Grid = New Grid("Grid", GetType(Grid_Columns), ClientListFields.CLIENTID, PermissionType.None,
				False, False, True, False, True, False, "Clients Basic Info", False, Nothing, Nothing, Nothing, False, False)

#End Region

#End Region

#Region " Tabs "

			Tabs = New TabStrip(New Generic.List(Of Tab) From {GridTab}, "Grid")
			Tabs.UseCustomKeyHandlers(_cfg)

#End Region

		End Sub

	End Class

End Namespace
