' Builds the editor's controls and holds the values the screen edits. The constructor creates
' every label, text box, check box, combo box and button and gives each control a security group.
' Data controls also get a design permission that either hides them or makes them read-only.
' DataBinder fills these controls from the loaded row and reads them back on save. FragmentFieldID
' and SortOrder are plain values kept alongside the controls rather than shown in one.
Imports RalnoRo.WinForms

Namespace DBFragmentField.Editor
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel
        Public Property AppScreenID As Integer? = 5479
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Nothing means a new, unsaved record. DataBinder sets it from the spawn parameters on the
        ''' first load and from the save result afterwards.
        ''' </summary>
        Public Property FragmentFieldID As Integer? = Nothing
        ''' <summary>
        ''' Not bound to any control: it is read from the loaded row and passed unchanged to the
        ''' save call.
        ''' </summary>
        Public Property SortOrder As Integer? = Nothing
        Public Property BusinessLogicTextTextBox_Label As Controls.Labels.Label
        Public Property BusinessLogicTextTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property FragmentFieldFullNameTextBox_Label As Controls.Labels.Label
        Public Property FragmentFieldFullNameTextBox As Controls.TextBoxes.NonMaskedTextBox
        Public Property IsCompleteCheckBox_Label As Controls.Labels.Label
        Public Property IsCompleteCheckBox As Controls.CheckBoxes.CheckBox
        Public Property ScreenControlIDComboBox_Label As Controls.Labels.Label
        Public Property ScreenControlIDComboBox As Controls.ComboBoxes.ComboBox
        Public Property WorkSheetNameTextBox_Label As Controls.Labels.Label
        Public Property WorkSheetNameTextBox As Controls.TextBoxes.NonMaskedTextBox

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            HeaderPanelTitleLabel = New Controls.Labels.Label With {
                    .Font = Helpers.StyleHelper.GetFont(14, False, False),
                    .ForeColor = Drawing.Color.White,
                    .Caption = "CCH Export Field"
                    }

            ' Has no caption here; only its font and colour are set.
            HeaderPanelSubTitleLabel = New Controls.Labels.Label With {
                    .Font = Helpers.StyleHelper.GetFont(12, False, False),
                    .ForeColor = Drawing.Color.Yellow
                    }

            MainCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Unlike the close button, it is marked as a data action and gated by a security
            ' group.
            MainSaveButton = New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "CCH Export Import Info"

            ' Multi-line, with a 250000-character limit for long free text. Its design permission
            ' is the hidden type, unlike the two read-only name fields.
            BusinessLogicTextTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "BusinessLogicTextTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
            BusinessLogicTextTextBox.ControlPermissions.SecurityGroup = "CCH Export Import Info"
            BusinessLogicTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HiddenPermission
            BusinessLogicTextTextBox_Label = New Controls.Labels.Label With {.Caption = "Business Logic:"}
            BusinessLogicTextTextBox_Label.ControlPermissions.SecurityGroup = "CCH Export Import Info"

            FragmentFieldFullNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "FragmentFieldFullNameTextBox", .Height = 23}
            FragmentFieldFullNameTextBox.ControlPermissions.SecurityGroup = "CCH Export Import Info"
            ' Read-only and not included in the save call; it shows a value loaded with the
            ' record.
            FragmentFieldFullNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnlyPermission
            FragmentFieldFullNameTextBox_Label = New Controls.Labels.Label With {.Caption = "CCH Worksheet Field:"}
            FragmentFieldFullNameTextBox_Label.ControlPermissions.SecurityGroup = "CCH Export Import Info"

            IsCompleteCheckBox = New Controls.CheckBoxes.CheckBox With {.Name = "IsCompleteCheckBox", .Height = 23}
            IsCompleteCheckBox.ControlPermissions.SecurityGroup = "CCH Export Import Info"
            IsCompleteCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HiddenPermission
            IsCompleteCheckBox_Label = New Controls.Labels.Label With {.Caption = "Complete?:"}
            IsCompleteCheckBox_Label.ControlPermissions.SecurityGroup = "CCH Export Import Info"

            ScreenControlIDComboBox = New Controls.ComboBoxes.ComboBox With {.Name = "ScreenControlIDComboBox", .Height = 23}
            ' This combo box and its label use a different security group from the other data
            ' controls.
            ScreenControlIDComboBox.ControlPermissions.SecurityGroup = "System"
            ScreenControlIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HiddenPermission
            ScreenControlIDComboBox_Label = New Controls.Labels.Label With {.Caption = "Screen Control:"}
            ScreenControlIDComboBox_Label.ControlPermissions.SecurityGroup = "System"

            WorkSheetNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "WorkSheetNameTextBox", .Height = 23}
            WorkSheetNameTextBox.ControlPermissions.SecurityGroup = "CCH Export Import Info"
            ' Read-only like the full-name box, and likewise loaded but not saved.
            WorkSheetNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnlyPermission
            WorkSheetNameTextBox_Label = New Controls.Labels.Label With {.Caption = "CCH Worksheet:"}
            WorkSheetNameTextBox_Label.ControlPermissions.SecurityGroup = "CCH Export Import Info"

        End Sub

    End Class
End Namespace
