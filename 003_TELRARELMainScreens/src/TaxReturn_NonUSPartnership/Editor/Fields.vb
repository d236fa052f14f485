Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Namespace TaxReturn_NonUSPartnership.Editor
    ''' <summary>
    ''' Groups the screen's header labels, buttons, notes and answer controls with the values of the
    ''' loaded return. Every control except HeaderPanelUserInfoLabel is built in the constructor, so
    ''' that label stays Nothing until something assigns it.
    ''' </summary>
    Public Class Fields
        Implements IFields
        ''' <summary>
        ''' Set once in the constructor and read-only after that, so a Fields instance keeps the
        ''' configuration it was created with.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "ScreenType Variables"
        ''' <summary>
        ''' Creates every control that Controller attaches handlers to.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' The title is the only header label given a fixed caption here. The subtitle below
            ' gets only its font and colour, so its text must be set later.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Non-US Partnerships"}

            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}

            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

            ' Of the two buttons, only Save is marked as a data action. Both share the same height
            ' and stay out of the default tab stops.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' The save button, notes, combo and their labels all use the "TDO Submissions" group.
            ' Rename it in every place together.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The notes value is sent to the save as entered, up to 250000 characters.
            NonUSPartnershipNotesTextBox = New NonMaskedTextBox With {.Name = "NonUSPartnershipNotesTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
            NonUSPartnershipNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Only the notes box and the combo also get the design permission type for security
            ' groups. Their labels and the save button carry the group name alone.
            NonUSPartnershipNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.DesignForSecurityGroups
            NonUSPartnershipNotesTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Notes:"}
            NonUSPartnershipNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The combo is created empty, with no items or data source set in this class.
            NonUSPartnershipYNAnswerIDComboBox = New ComboBox With {.Name = "NonUSPartnershipYNAnswerIDComboBox", .Height = 23}
            NonUSPartnershipYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSPartnershipYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.DesignForSecurityGroups
            NonUSPartnershipYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Non-US Partnership?:"}
            NonUSPartnershipYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub 'New

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Nullable, with an initial value fixed for every new instance. It can still be reassigned
        ''' because the property has a setter.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4874

        Public Property MainSaveButton As Button

        Public Property MainCancelButton As Button

        ''' <summary>
        ''' These hold values, not controls. RefreshControls resets them on first load and fills
        ''' them from the cached row; Nothing means no return is loaded.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        ''' <summary>
        ''' These are three-state flags. Nothing is distinct from False, so a reader must check
        ''' HasValue before using Value.
        ''' </summary>
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property NonUSPartnershipNotesTextBox_Label As Label

        Public Property NonUSPartnershipNotesTextBox As NonMaskedTextBox

        Public Property NonUSPartnershipYNAnswerIDComboBox_Label As Label

        Public Property NonUSPartnershipYNAnswerIDComboBox As ComboBox
#End Region
    End Class 'Fields
End Namespace
