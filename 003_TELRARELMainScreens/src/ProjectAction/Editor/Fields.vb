' Builds every control of the project action editor in its constructor: header labels, Close and
' Save buttons, the audit-trail override inputs, read-only workflow text boxes and the new file
' holder selector. Each control is tied to a security group, "Projects" or "Project Action
' Override", and most inputs also get a design permission type of Hide or Disable. Every input has
' a paired label in the same group, so both follow one permission rule. Apart from these controls,
' the class holds nullable project, workflow and assignee identifiers that stay Nothing until
' other code sets them.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Context
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace ProjectAction.Editor
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set once from the constructor argument and read-only afterwards, so one instance keeps a
    ''' single configuration for its whole life.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Creates the controls in fixed groups of input and label. The properties below only hold
    ''' references, so any control not created here, such as HeaderPanelUserInfoLabel, stays Nothing
    ''' until something outside assigns it.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration
        ' The title has a fixed caption at size 14, while the size 12 subtitle gets no caption
        ' here and starts blank until its Caption is set elsewhere.
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Project Action"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Save is flagged as a data action and placed in the "Projects" group, the same group as
        ' the workflow fields it saves.
        MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Projects"

        ' The three override inputs use the separate "Project Action Override" group with Hide, so
        ' a permission rule on that group affects them apart from the "Projects" fields. Their
        ' labels share the group but get no design permission type here.
        IsOverrideAddedByCheckBox = New CheckBox() With {.Name = "IsOverrideAddedByCheckBox", .Height = 23}
        IsOverrideAddedByCheckBox.ControlPermissions.SecurityGroup = "Project Action Override"
        IsOverrideAddedByCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hide
        IsOverrideAddedByCheckBox_Label = New Label() With {.Caption = "Override Audit Trail?:"}
        IsOverrideAddedByCheckBox_Label.ControlPermissions.SecurityGroup = "Project Action Override"

        OverrideAddedByUIDComboBox = New ComboBox() With {.Name = "OverrideAddedByUIDComboBox", .Height = 23}
        OverrideAddedByUIDComboBox.ControlPermissions.SecurityGroup = "Project Action Override"
        OverrideAddedByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hide
        OverrideAddedByUIDComboBox_Label = New Label() With {.Caption = "Assigned By:"}
        OverrideAddedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Project Action Override"

        ' Both bounds use 01 for day and month, so CDate gives the same dates whether the culture
        ' reads day or month first. The format shows a two-digit day, an abbreviated month name, a
        ' four-digit year and 24-hour time.
        OverrideAddedDateTimeDateTimePicker = New DateTimePicker() With {.Name = "OverrideAddedDateTimeDateTimePicker",
                                                                      .MinValue = CDate("01/01/1900 00:00"),
                                                                      .MaxValue = CDate("01/01/2050 00:00"),
                                                                      .FormatString = "dd MMM yyyy HH:mm", .Height = 23}
        OverrideAddedDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Project Action Override"
        OverrideAddedDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = PermissionType.Hide
        OverrideAddedDateTimeDateTimePicker_Label = New Label() With {.Caption = "Assigned Date/Time:"}
        OverrideAddedDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Project Action Override"

        ' The display-only text boxes use Disable where the editable inputs use Hide. Complexity,
        ' current status, workflow type, new team role and new status follow this same pattern.
        ProjectComplexityNameTextBox = New NonMaskedTextBox With {.Name = "ProjectComplexityNameTextBox", .Height = 23}
        ProjectComplexityNameTextBox.ControlPermissions.SecurityGroup = "Projects"
        ProjectComplexityNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disable
        ProjectComplexityNameTextBox_Label = New Label() With {.Caption = "Project Complexity:"}
        ProjectComplexityNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

        ' This is the only control here with IsRequired set, and the asterisk in its label caption
        ' matches that.
        WorkflowActionIDComboBox = New ComboBox() With {.Name = "WorkflowActionIDComboBox", .IsRequired = True, .Height = 23}
        WorkflowActionIDComboBox.ControlPermissions.SecurityGroup = "Projects"
        WorkflowActionIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hide
        WorkflowActionIDComboBox_Label = New Label() With {.Caption = "Action: *"}
        WorkflowActionIDComboBox_Label.ControlPermissions.SecurityGroup = "Projects"

        WorkflowStatusNameTextBox = New NonMaskedTextBox With {.Name = "WorkflowStatusNameTextBox", .Height = 23}
        WorkflowStatusNameTextBox.ControlPermissions.SecurityGroup = "Projects"
        WorkflowStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disable
        WorkflowStatusNameTextBox_Label = New Label() With {.Caption = "Current Status:"}
        WorkflowStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

        WorkflowTypeNameTextBox = New NonMaskedTextBox With {.Name = "WorkflowTypeNameTextBox", .Height = 23}
        WorkflowTypeNameTextBox.ControlPermissions.SecurityGroup = "Projects"
        WorkflowTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disable
        WorkflowTypeNameTextBox_Label = New Label() With {.Caption = "Workflow Type:"}
        WorkflowTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

        AssignToTeamRoleNameTextBox = New NonMaskedTextBox With {.Name = "AssignToTeamRoleNameTextBox", .Height = 23}
        AssignToTeamRoleNameTextBox.ControlPermissions.SecurityGroup = "Projects"
        AssignToTeamRoleNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disable
        AssignToTeamRoleNameTextBox_Label = New Label() With {.Caption = "New Team Role:"}
        AssignToTeamRoleNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

        ' Controls for AssignToUID assignment
        AssignToUIDSelector_Button = New Button() With {.Caption = ">>", .IsDataAction = True}
        ' Like Save, this button is a data action in "Projects". Its disabled text box next to it
        ' gets no Height, unlike the other inputs built in this constructor.
        AssignToUIDSelector_Button.ControlPermissions.SecurityGroup = "Projects"
        AssignToUIDSelector = New NonMaskedTextBox With {.Name = "AssignToUIDSelector"}
        AssignToUIDSelector.ControlPermissions.SecurityGroup = "Projects"
        AssignToUIDSelector.ControlPermissions.DesignPermissionType = PermissionType.Disable
        AssignToUIDSelector_Label = New Label() With {.Caption = "New File Holder:"}
        AssignToUIDSelector_Label.ControlPermissions.SecurityGroup = "Projects"

        AssignToWorkflowStatusNameTextBox = New NonMaskedTextBox With {.Name = "AssignToWorkflowStatusNameTextBox", .Height = 23}
        AssignToWorkflowStatusNameTextBox.ControlPermissions.SecurityGroup = "Projects"
        AssignToWorkflowStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Disable
        AssignToWorkflowStatusNameTextBox_Label = New Label() With {.Caption = "New Status:"}
        AssignToWorkflowStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

    End Sub

    ''' <summary>
    ''' Only the three header labels are part of the IFields contract. All other members are
    ''' reachable only through this class type.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Alone among the nullable identifiers, AppScreenID starts with a fixed value. The rest start
    ''' as Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4652
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    ''' <summary>
    ''' This property is kept apart from AssignToTeamRoleID, so both the earlier and the new team
    ''' role ID can be held at once.
    ''' </summary>
    Public Property PrevAssignToTeamRoleID As Integer? = Nothing
    Public Property ProjectActionID As Integer? = Nothing
    Public Property ProjectID As Integer? = Nothing
    Public Property FrontloaderUID As Integer? = Nothing
    Public Property ProjectAndAffiliationFullName As String = Nothing
    Public Property WorkflowStatusID As Integer? = Nothing
    Public Property WorkflowTypeID As Integer? = Nothing
    Public Property AssignToTeamRoleID As Integer? = Nothing
    ''' <summary>
    ''' Being a nullable Boolean, it has three states, and Nothing means no value has been set, not
    ''' False.
    ''' </summary>
    Public Property IsNotComplete As Boolean? = Nothing
    Public Property IsOverrideAddedByCheckBox_Label As Label
    Public Property IsOverrideAddedByCheckBox As CheckBox
    Public Property OverrideAddedByUIDComboBox_Label As Label
    Public Property OverrideAddedByUIDComboBox As ComboBox
    Public Property OverrideAddedDateTimeDateTimePicker_Label As Label
    Public Property OverrideAddedDateTimeDateTimePicker As DateTimePicker
    Public Property ProjectComplexityNameTextBox_Label As Label
    Public Property ProjectComplexityNameTextBox As NonMaskedTextBox
    Public Property WorkflowActionIDComboBox_Label As Label
    Public Property WorkflowActionIDComboBox As ComboBox
    Public Property WorkflowStatusNameTextBox_Label As Label
    Public Property WorkflowStatusNameTextBox As NonMaskedTextBox
    Public Property WorkflowTypeNameTextBox_Label As Label
    Public Property WorkflowTypeNameTextBox As NonMaskedTextBox
    Public Property AssignToTeamRoleNameTextBox_Label As Label
    Public Property AssignToTeamRoleNameTextBox As NonMaskedTextBox
    Public Property AssignToUIDSelector_Label As Label
    Public Property AssignToUIDSelector As NonMaskedTextBox
    Public Property AssignToUIDSelector_Button As Button
    ''' <summary>
    ''' This nullable ID sits beside the AssignToUIDSelector controls, but no code in this class
    ''' links the two, so whatever code uses them must keep them in step.
    ''' </summary>
    Public Property AssignToUID As Integer? = Nothing
    Public Property AssignToWorkflowStatusNameTextBox_Label As Label
    ''' <summary>
    ''' Like the other Disable-type text boxes, this one is created in the constructor and is
    ''' Nothing only if a caller replaces it through this public setter.
    ''' </summary>
    Public Property AssignToWorkflowStatusNameTextBox As NonMaskedTextBox

End Class
End Namespace
