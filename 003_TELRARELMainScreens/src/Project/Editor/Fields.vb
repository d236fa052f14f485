' Builds the controls of a project editor screen in one constructor and exposes each one through a
' public property, so the code that lays out and drives the screen reads ready-made controls
' instead of creating them. Each input control gets its name, size, limits and required flag. It
' is then tied to a security group and, except the check box's label, given a design permission
' type, so permission handling can act on it. Every field label is tagged with the same security
' group as its control, so a label and its control are governed together. The constructor must run
' before any control property is read, because the controls are only created there.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

Namespace Project.Editor
    ''' <summary>
    ''' Only the three header label properties are declared as IFields members. The other properties
    ''' are reachable only through the concrete Fields type.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title gets a fixed caption. The subtitle is only styled here and starts with no
            ' caption. Both use StyleHelper fonts at 14 and 12 points.
            HeaderPanelTitleLabel = New Labels.Label() With {
                .Font = Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Drawing.Color.White,
                .Caption = "Project"
            }

            HeaderPanelSubTitleLabel = New Labels.Label() With {
                .Font = Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Drawing.Color.Yellow
            }

            ' The close button is the only input-area control that gets no security group. Because
            ' of that, the permission settings applied to the other controls do not reach it.
            Dim cancelButton = New Buttons.Button() With {
                .Name = "CancelButton",
                .Caption = "&Close"
            }
            ' Both main buttons use a height of 29 rather than the 23 used by the input controls,
            ' and both leave DefaultTabStop off.
            cancelButton.Height = 29
            cancelButton.DefaultTabStop = False
            MainCancelButton = cancelButton

            Dim saveButton = New Buttons.Button() With {
                .IsDataAction = True,
                .Caption = "&Save"
            }
            saveButton.Height = 29
            saveButton.DefaultTabStop = False
            MainSaveButton = saveButton
            ' The save button carries the "Projects" security group but, unlike the input
            ' controls, gets no DesignPermissionType.
            MainSaveButton.ControlPermissions.SecurityGroup = "Projects"

            ' Accepts integers from 0 to 2,000,000,000. The standard "n0" format shows group
            ' separators and no decimals, so 1234567 displays as 1,234,567.
            Dim maskedNumericTextBox_CCHFormIDTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {
                .Name = "CCHFormIDTextBox",
                .MinValue = 0,
                .MaxValue = 2000000000
            }
            maskedNumericTextBox_CCHFormIDTextBox.MaxLength = 9
            maskedNumericTextBox_CCHFormIDTextBox.FormatString = "n0"
            maskedNumericTextBox_CCHFormIDTextBox.Height = 23
            CCHFormIDTextBox = maskedNumericTextBox_CCHFormIDTextBox
            CCHFormIDTextBox.ControlPermissions.SecurityGroup = "Projects"
            ' NoAccessOnly is the design permission for most inputs here. ClientIDSelector and
            ' OfficeNameTextBox use WriteOnly instead.
            CCHFormIDTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccessOnly
            CCHFormIDTextBox_Label = New Labels.Label() With {
                .Caption = "CCH Form ID:"
            }
            CCHFormIDTextBox_Label.ControlPermissions.SecurityGroup = "Projects"

            ' The ">>" button sits beside the client selector text box. It is flagged IsDataAction
            ' like the save button and shares the "Projects" group.
            ClientIDSelector_Button = New Buttons.Button() With {
                .Caption = ">>",
                .IsDataAction = True
            }
            ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Projects"


            ' The client selector is a plain required text box. The numeric ClientID property is
            ' kept separately and is not filled from this box anywhere in this class.
            Dim nonMaskedTextBox_ClientIDSelector = New TextBoxes.NonMaskedTextBox() With {
                .IsRequired = True,
                .Name = "ClientIDSelector"
            }
            ClientIDSelector = nonMaskedTextBox_ClientIDSelector
            ClientIDSelector.ControlPermissions.SecurityGroup = "Projects"
            ClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.WriteOnly
            ' A trailing "*" in a caption marks a control built with IsRequired = True. When a
            ' control's required flag changes, change its caption with it.
            ClientIDSelector_Label = New Labels.Label() With {
                .Caption = "Client: *"
            }
            ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Projects"
            
            ' Same 0 to 2,000,000,000 range, nine-character limit and "n0" format as the CCH Form
            ' ID box. Unlike that box, this one is required.
            Dim maskedNumericTextBox_FormQtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Integer) With {
                .Name = "FormQtyTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 2000000000
            }
            maskedNumericTextBox_FormQtyTextBox.MaxLength = 9
            maskedNumericTextBox_FormQtyTextBox.FormatString = "n0"
            maskedNumericTextBox_FormQtyTextBox.Height = 23
            FormQtyTextBox = maskedNumericTextBox_FormQtyTextBox
            FormQtyTextBox.ControlPermissions.SecurityGroup = "Projects"
            FormQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccessOnly
            FormQtyTextBox_Label = New Labels.Label() With {
                .Caption = "Form Qty Per Year: *"
            }
            FormQtyTextBox_Label.ControlPermissions.SecurityGroup = "Projects"
            
            ' Urgency uses its own "Project Urgency" group, so its visibility or editability can
            ' differ from the general "Projects" controls.
            Dim checkBox_IsUrgentCheckBox = New CheckBoxes.CheckBox() With {
                .Name = "IsUrgentCheckBox"
            }
            checkBox_IsUrgentCheckBox.Height = 23
            IsUrgentCheckBox = checkBox_IsUrgentCheckBox
            ' The check box has a DesignPermissionType, but its label only gets the group and no
            ' permission type.
            IsUrgentCheckBox.ControlPermissions.SecurityGroup = "Project Urgency"
            IsUrgentCheckBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccessOnly
            IsUrgentCheckBox_Label = New Labels.Label() With {
                .Caption = "Urgent?:"
            }
            IsUrgentCheckBox_Label.ControlPermissions.SecurityGroup = "Project Urgency"
            
            ' A multi-line box that can take up to 250,000 characters, starting at the single-line
            ' height of 23.
            Dim nonMaskedTextBox_NotesTextBox = New TextBoxes.NonMaskedTextBox() With {
                .Name = "NotesTextBox",
                .MaxLength = 250000,
                .IsMultiLine = True
            }
            nonMaskedTextBox_NotesTextBox.Height = 23
            NotesTextBox = nonMaskedTextBox_NotesTextBox
            NotesTextBox.ControlPermissions.SecurityGroup = "Projects"
            NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccessOnly
            NotesTextBox_Label = New Labels.Label() With {
                .Caption = "Notes:"
            }
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Projects"
            
            ' Complexity and its comment box both use the "Project Complexity" group, and so do
            ' their labels, so all four are governed together.
            Dim comboBox_ProjectComplexityIDComboBox = New ComboBoxes.ComboBox() With {
                .Name = "ProjectComplexityIDComboBox",
                .IsRequired = True
            }
            comboBox_ProjectComplexityIDComboBox.Height = 23
            ProjectComplexityIDComboBox = comboBox_ProjectComplexityIDComboBox
            ProjectComplexityIDComboBox.ControlPermissions.SecurityGroup = "Project Complexity"
            ProjectComplexityIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccessOnly
            ProjectComplexityIDComboBox_Label = New Labels.Label() With {
                .Caption = "Complexity: *"
            }
            ProjectComplexityIDComboBox_Label.ControlPermissions.SecurityGroup = "Project Complexity"
            
            ' Same 250,000-character multi-line setup as NotesTextBox, but in the complexity
            ' group.
            Dim nonMaskedTextBox_ProjectComplexityNotesTextBox = New TextBoxes.NonMaskedTextBox() With {
                .Name = "ProjectComplexityNotesTextBox",
                .MaxLength = 250000,
                .IsMultiLine = True
            }
            nonMaskedTextBox_ProjectComplexityNotesTextBox.Height = 23
            ProjectComplexityNotesTextBox = nonMaskedTextBox_ProjectComplexityNotesTextBox
            ProjectComplexityNotesTextBox.ControlPermissions.SecurityGroup = "Project Complexity"
            ProjectComplexityNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccessOnly
            ProjectComplexityNotesTextBox_Label = New Labels.Label() With {
                .Caption = "Complexity Comment:"
            }
            ProjectComplexityNotesTextBox_Label.ControlPermissions.SecurityGroup = "Project Complexity"
            
            ' Project names are capped at 50 characters. The box is not required, which matches
            ' its caption having no "*".
            Dim nonMaskedTextBox_ProjectNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .Name = "ProjectNameTextBox",
                .MaxLength = 50
            }
            nonMaskedTextBox_ProjectNameTextBox.Height = 23
            ProjectNameTextBox = nonMaskedTextBox_ProjectNameTextBox
            ProjectNameTextBox.ControlPermissions.SecurityGroup = "Projects"
            ProjectNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccessOnly
            ProjectNameTextBox_Label = New Labels.Label() With {
                .Caption = "Project Name:"
            }
            ProjectNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"
            
            ' Required combo box. Its items are not loaded in this class.
            Dim comboBox_ProjectTypeIDComboBox = New ComboBoxes.ComboBox() With {
                .Name = "ProjectTypeIDComboBox",
                .IsRequired = True
            }
            comboBox_ProjectTypeIDComboBox.Height = 23
            ProjectTypeIDComboBox = comboBox_ProjectTypeIDComboBox
            ProjectTypeIDComboBox.ControlPermissions.SecurityGroup = "Projects"
            ProjectTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccessOnly
            ProjectTypeIDComboBox_Label = New Labels.Label() With {
                .Caption = "Project Type: *"
            }
            ProjectTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Projects"
            
            ' "Tax Year From" is required, while "Tax Year To" below is optional. A range can
            ' therefore be entered with only its start year.
            Dim comboBox_TaxYearFromComboBox = New ComboBoxes.ComboBox() With {
                .Name = "TaxYearFromComboBox",
                .IsRequired = True
            }
            comboBox_TaxYearFromComboBox.Height = 23
            TaxYearFromComboBox = comboBox_TaxYearFromComboBox
            TaxYearFromComboBox.ControlPermissions.SecurityGroup = "Projects"
            TaxYearFromComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccessOnly
            TaxYearFromComboBox_Label = New Labels.Label() With {
                .Caption = "Tax Year From: *"
            }
            TaxYearFromComboBox_Label.ControlPermissions.SecurityGroup = "Projects"
            
            Dim comboBox_TaxYearToComboBox = New ComboBoxes.ComboBox() With {
                .Name = "TaxYearToComboBox"
            }
            comboBox_TaxYearToComboBox.Height = 23
            TaxYearToComboBox = comboBox_TaxYearToComboBox
            TaxYearToComboBox.ControlPermissions.SecurityGroup = "Projects"
            TaxYearToComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccessOnly
            TaxYearToComboBox_Label = New Labels.Label() With {
                .Caption = "Tax Year To:"
            }
            TaxYearToComboBox_Label.ControlPermissions.SecurityGroup = "Projects"
            
            Dim comboBox_FilingMethodIDComboBox = New ComboBoxes.ComboBox() With {
                .Name = "FilingMethodIDComboBox",
                .IsRequired = True
            }
            comboBox_FilingMethodIDComboBox.Height = 23
            FilingMethodIDComboBox = comboBox_FilingMethodIDComboBox
            FilingMethodIDComboBox.ControlPermissions.SecurityGroup = "Projects"
            FilingMethodIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccessOnly
            FilingMethodIDComboBox_Label = New Labels.Label() With {
                .Caption = "Filing Method: *"
            }
            FilingMethodIDComboBox_Label.ControlPermissions.SecurityGroup = "Projects"
            
            ' Office name sets no MaxLength and, like the client selector, uses WriteOnly rather
            ' than NoAccessOnly.
            Dim nonMaskedTextBox_OfficeNameTextBox = New TextBoxes.NonMaskedTextBox() With {
                .Name = "OfficeNameTextBox"
            }
            nonMaskedTextBox_OfficeNameTextBox.Height = 23
            OfficeNameTextBox = nonMaskedTextBox_OfficeNameTextBox
            OfficeNameTextBox.ControlPermissions.SecurityGroup = "Projects"
            OfficeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.WriteOnly
            OfficeNameTextBox_Label = New Labels.Label() With {
                .Caption = "Office:"
            }
            OfficeNameTextBox_Label.ControlPermissions.SecurityGroup = "Projects"
            
            ' Optional parent project selector. HasParentProject is a separate nullable flag and
            ' is not set from this combo box here.
            Dim comboBox_ParentProjectIDComboBox = New ComboBoxes.ComboBox() With {
                .Name = "ParentProjectIDComboBox"
            }
            comboBox_ParentProjectIDComboBox.Height = 23
            ParentProjectIDComboBox = comboBox_ParentProjectIDComboBox
            ParentProjectIDComboBox.ControlPermissions.SecurityGroup = "Projects"
            ParentProjectIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccessOnly
            ParentProjectIDComboBox_Label = New Labels.Label() With {
                .Caption = "Parent Project:"
            }
            ParentProjectIDComboBox_Label.ControlPermissions.SecurityGroup = "Projects"
            
        End Sub

        ''' <summary>
        ''' The title and subtitle labels are created in the constructor. HeaderPanelUserInfoLabel
        ''' is not created here and stays Nothing until it is assigned.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Property initializers such as this one run before the constructor body, so the value is
        ''' in place by the time the controls are built.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4662

        ''' <summary>
        ''' Set once in the constructor to the button built there. The property stays writable, so a
        ''' caller can replace it.
        ''' </summary>
        Public Property MainSaveButton As Buttons.Button

        Public Property MainCancelButton As Buttons.Button

        ''' <summary>
        ''' These nullable record values all start as Nothing. Nothing in this class assigns them,
        ''' so callers must tell an unset value apart from a loaded one.
        ''' </summary>
        Public Property LegacyProjectID As Integer? = Nothing

        Public Property ProjectFullName As String = Nothing

        Public Property ProjectID As Integer? = Nothing

        Public Property HasParentProject As Boolean? = Nothing

        ''' <summary>
        ''' Each "_Label" property holds the caption control paired with the input property that
        ''' follows it. Both are assigned together in the constructor.
        ''' </summary>
        Public Property CCHFormIDTextBox_Label As Label
        Public Property CCHFormIDTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property ClientIDSelector_Label As Label
        Public Property ClientIDSelector As TextBoxes.NonMaskedTextBox
        Public Property ClientIDSelector_Button As Buttons.Button
        ''' <summary>
        ''' Nullable client key kept alongside the selector controls. It starts as Nothing.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property FormQtyTextBox_Label As Label
        Public Property FormQtyTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property IsUrgentCheckBox_Label As Label
        Public Property IsUrgentCheckBox As CheckBoxes.CheckBox
        Public Property NotesTextBox_Label As Label
        Public Property NotesTextBox As TextBoxes.NonMaskedTextBox
        Public Property ProjectComplexityIDComboBox_Label As Label
        Public Property ProjectComplexityIDComboBox As ComboBoxes.ComboBox
        Public Property ProjectComplexityNotesTextBox_Label As Label
        Public Property ProjectComplexityNotesTextBox As TextBoxes.NonMaskedTextBox
        Public Property ProjectNameTextBox_Label As Label
        Public Property ProjectNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property ProjectTypeIDComboBox_Label As Label
        Public Property ProjectTypeIDComboBox As ComboBoxes.ComboBox
        Public Property TaxYearFromComboBox_Label As Label
        Public Property TaxYearFromComboBox As ComboBoxes.ComboBox
        Public Property TaxYearToComboBox_Label As Label
        Public Property TaxYearToComboBox As ComboBoxes.ComboBox
        Public Property FilingMethodIDComboBox_Label As Label
        Public Property FilingMethodIDComboBox As ComboBoxes.ComboBox
        Public Property OfficeNameTextBox_Label As Label
        Public Property OfficeNameTextBox As TextBoxes.NonMaskedTextBox
        Public Property ParentProjectIDComboBox_Label As Label
        ''' <summary>
        ''' Last control built in the constructor. Like TaxYearToComboBox it has no IsRequired flag,
        ''' so an empty selection is allowed.
        ''' </summary>
        Public Property ParentProjectIDComboBox As ComboBoxes.ComboBox
    End Class
End Namespace
