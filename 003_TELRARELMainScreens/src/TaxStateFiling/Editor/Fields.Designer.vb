Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Interfaces.Email
Imports TELRAREL.Common.Services.Email
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.GridViews
Imports RalnoRo.WinForms.Controls.GroupBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Containers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Entities
Imports TELRAREL.Common.Services
Imports TELRAREL.Common.Services.Providers.API
Imports TELRAREL.Common.Helpers.EFIN

Namespace TaxStateFiling.Editor
Public Class Fields : Implements IFields

	Private ReadOnly _cfg As Configuration

	Public Sub New(ByVal configuration As Configuration)

		_cfg = configuration

		Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
			.Font = StyleHelper.GetFont(14, False, False),
			.ForeColor = System.Drawing.Color.White,
			.Caption = "State Filing"}
		Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
			.Font = StyleHelper.GetFont(12, False, False),
			.ForeColor = System.Drawing.Color.Yellow}
		Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
			.Name = "CancelButton",
			.Caption = "&Close",
			.Height = 29,
			.DefaultTabStop = False}
		Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
			.IsDataAction = True,
			.Caption = "&Save",
			.Height = 29,
			.DefaultTabStop = False}
		Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
		Me.MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
			.IsDataAction = True,
			.Caption = "&Delete",
			.Height = 29,
			.DefaultTabStop = False}
		Me.MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"
		Me.TSJTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
			.Name = "TSJTypeIDComboBox",
			.IsRequired = True,
			.Height = 23}
		Me.TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		Me.TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Restricted
		Me.TSJTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
			.Caption = "Filing Requirement For: *"}
		Me.TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
		Me.USStateIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
			.Name = "USStateIDComboBox",
			.IsRequired = True,
			.Height = 23}
		Me.USStateIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		Me.USStateIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Restricted
		Me.USStateIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
			.Caption = "US State: *"}
		Me.USStateIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

	End Sub

#Region "Standard Fields"
Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
Public Property AppScreenID As Integer? = 4830
Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
Public Property ClientID As Integer? = Nothing
Public Property TaxReturnID As Integer? = Nothing
Public Property TaxStateFilingID As Integer? = Nothing
Public Property InclSpouse_IsNo As Boolean? = Nothing
Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
#End Region
#Region "General Fields"
Public Property TSJTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
Public Property TSJTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
Public Property USStateIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
Public Property USStateIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
#End Region
End Class
End Namespace
