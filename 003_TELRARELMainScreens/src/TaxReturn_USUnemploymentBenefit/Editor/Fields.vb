Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms

Namespace TaxReturn_USUnemploymentBenefit.Editor

    ''' <summary>
    ''' Holds the screen's controls and the values loaded for the current tax return.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Assigned once from the constructor argument; ReadOnly stops any later reassignment.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Nullable screen ID that starts at 4918 for each new instance; as a read-write property
        ''' it can still be replaced or cleared.
        ''' </summary>
        Property AppScreenID As Integer? = 4918
        Property MainSaveButton As Button
        Property MainCancelButton As Button
        ''' <summary>
        ''' Nothing until the first refresh loads a return.
        ''' </summary>
        Property IsNotValidNationality As Boolean? = Nothing
        ''' <summary>
        ''' Nothing until a value is assigned, so code reading it must handle the no-return case.
        ''' </summary>
        Property TaxReturnID As Integer?
        ''' <summary>
        ''' Three states: Nothing when not yet set, then True or False.
        ''' </summary>
        Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Property USUnemploymentBenefitYNAnswerIDComboBox_Label As Label
        ''' <summary>
        ''' Fully qualified because only the Buttons, Labels and TextBoxes control namespaces are
        ''' imported, not ComboBoxes.
        ''' </summary>
        Property USUnemploymentBenefitYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "US Unemployment Benefits"}
            ' The subtitle gets a font and colour here but no caption, so it shows nothing until
            ' one is assigned.
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}
            ' Configuration.IsCancelButtonActive reads this Name.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Unlike the Cancel button, Save gets no Name, so nothing can look it up by name.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' Uses the same security group as the access check in Initialise. Keep the two in
            ' step.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The Name matches the property name, so lookups by name and by property refer to the
            ' same control.
            USUnemploymentBenefitYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "USUnemploymentBenefitYNAnswerIDComboBox", .Height = 23}
            USUnemploymentBenefitYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Marks the answer as required by design.
            USUnemploymentBenefitYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            USUnemploymentBenefitYNAnswerIDComboBox_Label = New Label With {.Caption = "US Unemployment Benefits?:"}
            ' The label, the combo box and the Save button all share this group, so a change to it
            ' must be made in all three places.
            USUnemploymentBenefitYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        End Sub

    End Class

End Namespace
