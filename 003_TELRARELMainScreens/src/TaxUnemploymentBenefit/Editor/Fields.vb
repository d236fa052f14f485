' Holds the controls and key values for the editor screen of a single non-US payment or benefit
' record, all built once when the class is constructed. The constructor creates the header labels,
' the Close, Save and Delete buttons, and five input controls, each paired with its caption label.
' Every input, every caption label, and the Save and Delete buttons are placed in the same "TDO
' Submissions" security group. The nullable ID and flag properties are not set here and are left
' for the code that opens the screen to fill in. Only the three header labels are mapped to
' IFields members; everything else is an ordinary public property.
Imports TELRAREL.Common.Helpers

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace TaxUnemploymentBenefit.Editor
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' The constructor never creates this label, so it stays Nothing until something outside
        ''' this class assigns it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Unlike the other Integer? properties, this one starts with a fixed screen number instead
        ''' of Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4916
        ''' <summary>
        ''' Save and Delete are created with IsDataAction and the security group; Close gets
        ''' neither, so the three buttons are not configured alike.
        ''' </summary>
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' The record keys start as Nothing; a Nothing TaxUnemploymentBenefitID is kept apart from
        ''' any real ID.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxUnemploymentBenefitID As Integer? = Nothing

        ''' <summary>
        ''' Both flags are tri-state, so Nothing (not yet known) must be handled apart from False.
        ''' </summary>
        Public Property InclSpouse_IsNo As Boolean? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        Public Property BenefitAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property BenefitAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        Public Property BenefitTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property BenefitTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property CountryIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CountryIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property CurrencyIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property CurrencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        Public Property OtherBenefitTypeNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property OtherBenefitTypeNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property TSJTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        Public Property TSJTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' Controls are built in a fixed order: header labels, then buttons, then each input
        ''' followed by its own caption label.
        ''' </summary>
        Sub New(configuration As Configuration)
            Me._cfg = configuration

            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Non-US Payment or Benefit"}
            ' Unlike the title label, the subtitle gets no caption here, so it starts empty until
            ' text is assigned to it.
            HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

            MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The amount accepts 0 up to 100,000,000,000 and is formatted with "n2", which gives
            ' two decimals with digit grouping. For example, 1234.5 would appear as 1,234.50 under
            ' a culture that groups with commas.
            BenefitAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "BenefitAmtTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString="n2", .Height = 23}
            BenefitAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            BenefitAmtTextBox.ControlPermissions.DesignPermissionType = 1
            ' The trailing "*" in each caption matches the IsRequired setting on its control. A
            ' caption must change together with its control's flag, or the two will disagree.
            BenefitAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Amount: *"}
            BenefitAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            BenefitTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "BenefitTypeIDComboBox", .IsRequired = True, .Height = 23}
            BenefitTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            BenefitTypeIDComboBox.ControlPermissions.DesignPermissionType = 1
            BenefitTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Payment or Benefit Type: *"}
            BenefitTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            CountryIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "CountryIDComboBox", .IsRequired = True, .Height = 23}
            CountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CountryIDComboBox.ControlPermissions.DesignPermissionType = 1
            CountryIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Country: *"}
            CountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            CurrencyIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "CurrencyIDComboBox", .IsRequired = True, .Height = 23}
            CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CurrencyIDComboBox.ControlPermissions.DesignPermissionType = 1
            CurrencyIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Currency: *"}
            CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' This is the only input without IsRequired, so its label has no "*"; it takes at most
            ' 50 characters.
            OtherBenefitTypeNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "OtherBenefitTypeNameTextBox", .MaxLength = 50, .Height = 23}
            OtherBenefitTypeNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            OtherBenefitTypeNameTextBox.ControlPermissions.DesignPermissionType = 1
            OtherBenefitTypeNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Other Payment or Benefit Type:"}
            OtherBenefitTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' This combo is required, and its caption calls it the payment or benefit recipient.
            TSJTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
            TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = 1
            TSJTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Payment or Benefit Recipient: *"}
            TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        End Sub

    End Class
End Namespace
