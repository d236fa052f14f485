Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.NumericTextBoxes
Imports RalnoRo.WinForms.Controls.MaskedComboBoxControls
Imports RalnoRo.WinForms.Modeling
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls
Imports RalnoRo.Reporting

Namespace TaxReturn_Nationality.Editor
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        'Common
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        Public Property AppScreenID As Int32? = 4811


        'Main
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property Main_ClearProformaInfoButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property IsProformaNationality As Boolean? = Nothing

        Public Property TaxReturnID As Nullable(Of Integer) = Nothing

        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        Public Property VersionNo As Integer? = Nothing

        Public Property ExpatriatedYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property ExpatriatedYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property GreenCardYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property GreenCardYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property LivedUSEndDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LivedUSEndDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

        Public Property LivedUSStartDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LivedUSStartDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker

        Public Property LivedUSYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property LivedUSYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property NationalityCountry1IDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property NationalityCountry1IDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property NationalityCountry2IDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property NationalityCountry2IDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property NationalityCountry3IDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property NationalityCountry3IDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property NationalityTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property NationalityTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property UserDependentYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property UserDependentYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property USIncomeYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property USIncomeYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property VisaTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property VisaTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property VisaTypeTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property VisaTypeTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox


        Public Sub New(configuration As Configuration)
            _cfg = configuration

            'Common
            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            HeaderPanelTitleLabel.Caption = "Nationality"

            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            'Main
            MainCancelButton = New Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}

            MainSaveButton = New Button() With {.Height = 29, .IsDataAction = True, .Caption = "&Save", .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            Main_ClearProformaInfoButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = "Cle&ar Proforma Nationality Info", .Height = 23, .Name = "ClearProformaInfo", .IsDataAction = False}
            Main_ClearProformaInfoButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ExpatriatedYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Height = 23, .Name = "ExpatriatedYNAnswerIDComboBox"}
            ExpatriatedYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ExpatriatedYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.write
            ExpatriatedYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Expatriated?:"}
            ExpatriatedYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            GreenCardYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Height = 23, .Name = "GreenCardYNAnswerIDComboBox"}
            GreenCardYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            GreenCardYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.write
            GreenCardYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Green Card Holder?:"}
            GreenCardYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            LivedUSEndDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Height = 23, .Name = "LivedUSEndDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy"}
            LivedUSEndDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            LivedUSEndDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.write
            LivedUSEndDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Lived in US End Date:"}
            LivedUSEndDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            LivedUSStartDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Height = 23, .Name = "LivedUSStartDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy"}
            LivedUSStartDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            LivedUSStartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.write
            LivedUSStartDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Lived in US Start Date:"}
            LivedUSStartDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            LivedUSYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Height = 23, .Name = "LivedUSYNAnswerIDComboBox"}
            LivedUSYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            LivedUSYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.write
            LivedUSYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Lived in US?:"}
            LivedUSYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NationalityCountry1IDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Height = 23, .Name = "NationalityCountry1IDComboBox"}
            NationalityCountry1IDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NationalityCountry1IDComboBox.ControlPermissions.DesignPermissionType = PermissionType.write
            NationalityCountry1IDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Other Nationality 1:"}
            NationalityCountry1IDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NationalityCountry2IDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Height = 23, .Name = "NationalityCountry2IDComboBox"}
            NationalityCountry2IDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NationalityCountry2IDComboBox.ControlPermissions.DesignPermissionType = PermissionType.write
            NationalityCountry2IDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Other Nationality 2:"}
            NationalityCountry2IDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NationalityCountry3IDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Height = 23, .Name = "NationalityCountry3IDComboBox"}
            NationalityCountry3IDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NationalityCountry3IDComboBox.ControlPermissions.DesignPermissionType = PermissionType.write
            NationalityCountry3IDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Other Nationality 3:"}
            NationalityCountry3IDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            NationalityTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Height = 23, .Name = "NationalityTypeIDComboBox"}
            NationalityTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NationalityTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.write
            NationalityTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Nationality Type:"}
            NationalityTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            UserDependentYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Height = 23, .Name = "UserDependentYNAnswerIDComboBox"}
            UserDependentYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            UserDependentYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.write
            UserDependentYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Dependent On Another Tax Return?:"}
            UserDependentYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            USIncomeYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Height = 23, .Name = "USIncomeYNAnswerIDComboBox"}
            USIncomeYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            USIncomeYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.write
            USIncomeYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "US Income?:"}
            USIncomeYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            VisaTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Height = 23, .Name = "VisaTypeIDComboBox"}
            VisaTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            VisaTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.write
            VisaTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Visa Type:"}
            VisaTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            VisaTypeTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Height = 23, .Name = "VisaTypeTextTextBox", .MaxLength = 50}
            VisaTypeTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            VisaTypeTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.write
            VisaTypeTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Other Visa Type:"}
            VisaTypeTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub
    End Class
End Namespace
