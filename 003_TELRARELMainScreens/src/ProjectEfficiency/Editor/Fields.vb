' Builds the controls and header labels for the project efficiency editor and exposes them as
' properties that DataBinder reads and writes. The constructor sets captions, sizes, formats and
' limits. It puts every data text box, every data label and the save button in the "Project
' Efficiency Hours" security group. The two record values, ProjectEfficiencyID and
' TeamMemberUserDisplayName, are plain properties that DataBinder fills from the loaded record.
Imports RalnoRo.WinForms.Attributes
Imports RalnoRo.WinForms.Helpers
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons


Namespace ProjectEfficiency.Editor
Public Class Fields
	Implements RalnoRo.WinForms.Interfaces.IFields

	Private ReadOnly _cfg As Configuration

	Public Property HeaderPanelTitleLabel() As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
	Public Property HeaderPanelSubTitleLabel() As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
	Public Property HeaderPanelUserInfoLabel() As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
	Public Property AppScreenID() As Integer? = 5429
	Public Property MainSaveButton() As Button
	Public Property MainCancelButton() As Button
	''' <summary>
	''' Stays Nothing until DataBinder takes an ID from the spawn parameters or from a successful
	''' save. While it is Nothing, no record values are loaded into the controls.
	''' </summary>
	Public Property ProjectEfficiencyID() As Integer? = Nothing
	''' <summary>
	''' Set by DataBinder.RefreshControls and returned by DataBinder.GetScreenSubTitle.
	''' </summary>
	Public Property TeamMemberUserDisplayName() As String = Nothing
	Public Property EfficiencyHoursTextBox_Label() As Label
	Public Property EfficiencyHoursTextBox() As MaskedNumericTextBox(Of Decimal)
	Public Property NotesTextBox_Label() As Label
	Public Property NotesTextBox() As NonMaskedTextBox
	Public Property OverrideEfficiencyHoursTextBox_Label() As Label
	Public Property OverrideEfficiencyHoursTextBox() As MaskedNumericTextBox(Of Decimal)
	Public Property ProjectComplexityNameTextBox_Label() As Label
	Public Property ProjectComplexityNameTextBox() As NonMaskedTextBox
	Public Property ProjectFullNameTextBox_Label() As Label
	Public Property ProjectFullNameTextBox() As NonMaskedTextBox
	Public Property TeamRoleNameTextBox_Label() As Label
	Public Property TeamRoleNameTextBox() As NonMaskedTextBox

	Public Sub New(configuration As Configuration)
		_cfg = configuration

		HeaderPanelTitleLabel = New Label With {
			.Font = StyleHelper.GetFont(14, False),
			.ForeColor = Color.White,
			.Caption = "Efficiency Hours"
		}
		' The subtitle label gets no caption here.
		HeaderPanelSubTitleLabel = New Label With {
			.Font = StyleHelper.GetFont(12, False),
			.ForeColor = Color.Yellow
		}
		' Only the cancel button gets a Name, and neither button has a default tab stop.
		MainCancelButton = New Button With {
			.Name = "CancelButton",
			.Caption = "&Close",
			.Height = 29,
			.DefaultTabStop = False
		}
		' Only the save button is marked as a data action, and only it carries the security group.
		MainSaveButton = New Button With {
			.IsDataAction = True,
			.Caption = "&Save",
			.Height = 29,
			.DefaultTabStop = False
		}
		MainSaveButton.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
		' No MinValue or MaxValue is set here. DataBinder loads this value but never sends it when
		' saving.
		EfficiencyHoursTextBox = New MaskedNumericTextBox(Of Decimal) With {
			.Name = "EfficiencyHoursTextBox",
			.Height = 23,
			.FormatString = "g3"
		}
		EfficiencyHoursTextBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
		EfficiencyHoursTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AutoInserted
		EfficiencyHoursTextBox_Label = New Label With {
			.Caption = "Standard Efficiency Hours:"
		}
		EfficiencyHoursTextBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
		' Multi-line and capped at 250000 characters. Main_Save sends its value as Notes, and its
		' label captions it as override notes.
		NotesTextBox = New NonMaskedTextBox With {
			.Name = "NotesTextBox",
			.MaxLength = 250000,
			.IsMultiLine = True,
			.Height = 23
		}
		NotesTextBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
		NotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
		NotesTextBox_Label = New Label With {
			.Caption = "Override Notes:"
		}
		NotesTextBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
		' MinValue 0 is the bound that Main_PreSave checks, and MaxValue is one hundred billion.
		' As a .NET standard format string, "g3" keeps three significant digits, so 12.345 would
		' show as 12.3.
		OverrideEfficiencyHoursTextBox = New MaskedNumericTextBox(Of Decimal) With {
			.Name = "OverrideEfficiencyHoursTextBox",
			.MinValue = 0,
			.MaxValue = 100000000000D,
			.MaxLength = 28,
			.Height = 23,
			.FormatString = "g3"
		}
		OverrideEfficiencyHoursTextBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
		' Override hours and notes are Optional, while the four values that are only loaded from
		' the record are AutoInserted.
		OverrideEfficiencyHoursTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Optional
		OverrideEfficiencyHoursTextBox_Label = New Label With {
			.Caption = "Override Efficiency Hours:"
		}
		OverrideEfficiencyHoursTextBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
		' This text box and the two after it show names read from the record, and Main_Save never
		' sends them.
		ProjectComplexityNameTextBox = New NonMaskedTextBox With {
			.Name = "ProjectComplexityNameTextBox",
			.Height = 23
		}
		ProjectComplexityNameTextBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
		ProjectComplexityNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AutoInserted
		ProjectComplexityNameTextBox_Label = New Label With {
			.Caption = "Complexity:"
		}
		ProjectComplexityNameTextBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
		ProjectFullNameTextBox = New NonMaskedTextBox With {
			.Name = "ProjectFullNameTextBox",
			.Height = 23
		}
		ProjectFullNameTextBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
		ProjectFullNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AutoInserted
		ProjectFullNameTextBox_Label = New Label With {
			.Caption = "Project:"
		}
		ProjectFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
		TeamRoleNameTextBox = New NonMaskedTextBox With {
			.Name = "TeamRoleNameTextBox",
			.Height = 23
		}
		TeamRoleNameTextBox.ControlPermissions.SecurityGroup = "Project Efficiency Hours"
		TeamRoleNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AutoInserted
		TeamRoleNameTextBox_Label = New Label With {
			.Caption = "Team Role:"
		}
		TeamRoleNameTextBox_Label.ControlPermissions.SecurityGroup = "Project Efficiency Hours"


	End Sub

End Class
End Namespace
