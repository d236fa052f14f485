' Builds the controls and holds the state for an editor screen over US bank interest: header
' labels, close, save and delete buttons, and a caption label paired with an input control for
' each data field. Everything is created in the constructor, so every control exists as soon as an
' instance does. Each field control and its label join the same security group. Field controls
' also get a design permission type that hides the control along with its descriptor, except the
' prior-year interest box, which uses DisabledViewOnly. Required fields pair IsRequired on the
' control with an asterisk in the label caption.
Imports RalnoRo.WinForms.Helpers

Namespace TaxInterest_US.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Assigned once in the constructor; ReadOnly keeps it fixed for the life of the instance.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Starts with a fixed screen number, unlike the state values below, which start as Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4896

    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' These nullable values start as Nothing so an unset value stays distinct from 0 or False;
    ''' this class declares them but never assigns them.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property HasProformaData As Boolean? = Nothing
    Public Property TaxInterestID As Integer? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property Form1099YNAnswerID_IsNotYes As Boolean? = Nothing
    Public Property InclSpouse_IsNo As Boolean? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Integer? = Nothing

    Public Property BankAccountNoTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property BankAccountNoTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property BankNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property BankNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property Form1099YNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property Form1099YNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property InterestAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property InterestAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property PriorYearInterestAmtUSDTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PriorYearInterestAmtUSDTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property TaxAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TaxAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property TSJTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TSJTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' Only the title gets a fixed caption; the subtitle gets a smaller yellow font and no
        ' caption.
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "US Bank Interest"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' Close is not a data action and gets no security group, so unlike Save and Delete it is
        ' not tied to the permission group. The & in each caption marks the next letter as its
        ' Alt-key shortcut, following WinForms convention.
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Height = 29, .Caption = "&Save", .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
        MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Height = 29, .Caption = "&Delete", .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Optional field: it has no IsRequired and no asterisk on its label, and input is capped
        ' at 29 characters.
        BankAccountNoTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "BankAccountNoTextBox", .Height = 23, .MaxLength = 29}
        BankAccountNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        BankAccountNoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HideControlAndDescriptor

        BankAccountNoTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Bank Account No:"}
        BankAccountNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Required, up to 100 characters; the asterisk in the label caption mirrors IsRequired.
        BankNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "BankNameTextBox", .Height = 23, .IsRequired = True, .MaxLength = 100}
        BankNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        BankNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HideControlAndDescriptor

        BankNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Bank Name: *"}
        BankNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        Form1099YNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "Form1099YNAnswerIDComboBox", .Height = 23, .IsRequired = True}
        Form1099YNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Form1099YNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HideControlAndDescriptor

        Form1099YNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Form 1099-INT Provided?: *"}
        Form1099YNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Accepts 0 to 100,000,000,000 with up to 28 typed characters; the standard n2 format
        ' shows two decimals with group separators, so 1234.5 displays as 1,234.50.
        InterestAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "InterestAmtTextBox", .Height = 23, .MaxValue = 100000000000D, .MinValue = 0D, .MaxLength = 28, .FormatString = "n2"}
        InterestAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        InterestAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HideControlAndDescriptor

        InterestAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Interest Amt (USD):"}
        InterestAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Has no MinValue, MaxValue or MaxLength, and uses DisabledViewOnly rather than
        ' HideControlAndDescriptor as its design permission type.
        PriorYearInterestAmtUSDTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "PriorYearInterestAmtUSDTextBox", .Height = 23, .FormatString = "n2"}
        PriorYearInterestAmtUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        PriorYearInterestAmtUSDTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DisabledViewOnly

        PriorYearInterestAmtUSDTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Interest Amt Prior Year Value (USD):"}
        PriorYearInterestAmtUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Same range, length and format as the interest amount, but not marked required, matching
        ' its "optional" label.
        TaxAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TaxAmtTextBox", .Height = 23, .MaxValue = 100000000000D, .MinValue = 0D, .MaxLength = 28, .FormatString = "n2"}
        TaxAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TaxAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HideControlAndDescriptor

        TaxAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Tax Withheld (optional):"}
        TaxAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Required, like the bank name and the 1099 answer; its label carries the asterisk.
        TSJTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TSJTypeIDComboBox", .Height = 23, .IsRequired = True}
        TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HideControlAndDescriptor

        TSJTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Account Holder: *"}
        TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

End Class
End Namespace
