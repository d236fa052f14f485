' Builds, in its constructor, every control the quality description editor shows: header title and
' subtitle labels, Save, Close and Delete buttons, and a caption label paired with each of three
' multi-line text boxes and two combo boxes. Each control gets its size, caption and flags. Every
' control except the Close button and the two header labels is tied to the same "QA Descriptions"
' security group. The header labels are exposed through the IFields interface, while the buttons
' and form controls are plain public properties.
Imports RalnoRo.WinForms.Controls

Namespace QualityDesc.Editor
Public Class Fields
	Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Fields"

#Region "HeaderControls"

	Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Nullable, yet it starts with a fixed value, whereas QualityDescID below starts as Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5034

#End Region 'HeaderControls

#Region "Buttons"

    Public Property MainSaveButton As Buttons.Button

    Public Property MainCancelButton As Buttons.Button

    Public Property MainDeleteButton As Buttons.Button

#End Region 'Buttons


#Region "Form Fields"
    ''' <summary>
    ''' A plain nullable number rather than a control; the constructor never sets it, so it stays
    ''' Nothing until something assigns it.
    ''' </summary>
    Public Property QualityDescID As Integer? = Nothing
    Public Property CommsQualityDescTextBox_Label As Labels.Label
    Public Property CommsQualityDescTextBox As TextBoxes.NonMaskedTextBox
    Public Property JobTitleGroupIDComboBox_Label As Labels.Label
    Public Property JobTitleGroupIDComboBox As ComboBoxes.ComboBox
    Public Property PaperQualityDescTextBox_Label As Labels.Label
    Public Property PaperQualityDescTextBox As TextBoxes.NonMaskedTextBox
    Public Property TeamRoleIDComboBox_Label As Labels.Label
    Public Property TeamRoleIDComboBox As ComboBoxes.ComboBox
    Public Property WorkQualityDescTextBox_Label As Labels.Label
    Public Property WorkQualityDescTextBox As TextBoxes.NonMaskedTextBox
#End Region 'Form Fields

#End Region 'Fields

#Region "Constructor"

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration


        ''Header control setup
		Me.HeaderPanelTitleLabel = New Labels.Label()
		' The title uses a 14 point white font and gets a fixed caption; the subtitle below gets a
		' 12 point yellow font but no caption, so it shows no text until a caption is assigned
		' after construction.
		Me.HeaderPanelTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14F, False, False)
		Me.HeaderPanelTitleLabel.ForeColor = System.Drawing.Color.White
		Me.HeaderPanelTitleLabel.Caption = "QA Expectation Description"

        Me.HeaderPanelSubTitleLabel = New Labels.Label()
		Me.HeaderPanelSubTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12F, False, False)
		Me.HeaderPanelSubTitleLabel.ForeColor = System.Drawing.Color.Yellow

            ''Main Cancel button
            MainCancelButton = New Buttons.Button With
                {
                    .Name = "CancelButton",
                    .Caption = "&Close",
                    .Height = 29,
                    .DefaultTabStop = False
                }

            ''Main Save Button
            MainSaveButton = New Buttons.Button With
                {
                    .IsDataAction = True,
                    .Caption = "&Save",
                    .Height = 29,
                    .DefaultTabStop = False
                }
            ' Save and Delete are both marked IsDataAction and share the security group used by
            ' the form controls; the Close button above is given neither setting.
            MainSaveButton.ControlPermissions.SecurityGroup = "QA Descriptions"


            ''Main Delete Button
            MainDeleteButton = New Buttons.Button With
                {
                    .IsDataAction = True,
                    .Caption = "&Delete",
                    .Height = 29,
                    .DefaultTabStop = False
            }
            ' This group string has to match Save and the form controls for all of the screen's
            ' data actions to stay under the one group.
            MainDeleteButton.ControlPermissions.SecurityGroup = "QA Descriptions"


            ' Form Controls
            'CommsQualityDescTextBox 
            CommsQualityDescTextBox = New TextBoxes.NonMaskedTextBox With
                {
                    .Name = "CommsQualityDescTextBox",
                    .IsRequired = True,
                    .MaxLength = 250000,
                    .IsMultiLine = True,
                    .Height = 23
                }
            ' Every input control is IsRequired; the text boxes allow 250000 characters and are
            ' multi-line, yet their Height of 23 is the same as the combo boxes'.
            CommsQualityDescTextBox.ControlPermissions.SecurityGroup = "QA Descriptions"
            ' Input controls get both the group and a Read design permission, while their caption
            ' labels get the group only.
            CommsQualityDescTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read

            'LabelControl
            CommsQualityDescTextBox_Label = New Labels.Label With
                {
                    .Caption = "Comms & Critical Thinking: *"
                }
            ' The trailing asterisk in each input label caption matches that input's IsRequired
            ' True; changing one without the other makes the caption misstate the rule.
            CommsQualityDescTextBox_Label.ControlPermissions.SecurityGroup = "QA Descriptions"

            'JobTitleGroupIDComboBox 
            JobTitleGroupIDComboBox = New ComboBoxes.ComboBox With
                {
                    .Name = "JobTitleGroupIDComboBox",
                    .IsRequired = True,
                    .Height = 23
                }
            ' Combo boxes get no MaxLength, and no items are added to them here.
            JobTitleGroupIDComboBox.ControlPermissions.SecurityGroup = "QA Descriptions"
            JobTitleGroupIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read

            'LabelControl
            JobTitleGroupIDComboBox_Label = New Labels.Label With
                {
                    .Caption = "Job Title Peer Group: *"
                }
            JobTitleGroupIDComboBox_Label.ControlPermissions.SecurityGroup = "QA Descriptions"

            'PaperQualityDescTextBox 
            PaperQualityDescTextBox = New TextBoxes.NonMaskedTextBox With
                {
                    .Name = "PaperQualityDescTextBox",
                    .IsRequired = True,
                    .MaxLength = 250000,
                    .IsMultiLine = True,
                    .Height = 23
                }
            PaperQualityDescTextBox.ControlPermissions.SecurityGroup = "QA Descriptions"
            ' The three text boxes carry identical settings apart from Name, so a change such as a
            ' new MaxLength must be repeated on each.
            PaperQualityDescTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read

            'LabelControl
            PaperQualityDescTextBox_Label = New Labels.Label With
                {
                    .Caption = "Working Papers Quality: *"
                }
            PaperQualityDescTextBox_Label.ControlPermissions.SecurityGroup = "QA Descriptions"

            'TeamRoleIDComboBox 
            TeamRoleIDComboBox = New ComboBoxes.ComboBox With
                {
                    .Name = "TeamRoleIDComboBox",
                    .IsRequired = True,
                    .Height = 23
                }
            TeamRoleIDComboBox.ControlPermissions.SecurityGroup = "QA Descriptions"
            TeamRoleIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read

            'LabelControl
            TeamRoleIDComboBox_Label = New Labels.Label With
                {
                    .Caption = "Team Role: *"
                }
            TeamRoleIDComboBox_Label.ControlPermissions.SecurityGroup = "QA Descriptions"

            'WorkQualityDescTextBox 
            WorkQualityDescTextBox = New TextBoxes.NonMaskedTextBox With
                {
                    .Name = "WorkQualityDescTextBox",
                    .IsRequired = True,
                    .MaxLength = 250000,
                    .IsMultiLine = True,
                    .Height = 23
                }
            WorkQualityDescTextBox.ControlPermissions.SecurityGroup = "QA Descriptions"
            WorkQualityDescTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Read

            'LabelControl
            WorkQualityDescTextBox_Label = New Labels.Label With
                {
                    .Caption = "Work Quality: *"
                }
            ' As with every input label, this label carries only its input's security group and no
            ' design permission.
            WorkQualityDescTextBox_Label.ControlPermissions.SecurityGroup = "QA Descriptions"

    End Sub

#End Region

End Class
End Namespace
