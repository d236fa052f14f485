' Builds every control the non-US self-employment expense editor shows: header labels,
' Close/Save/Delete buttons, and inputs for expense amount, expense type, other-expense
' description, prior-year USD value, business and currency. The constructor creates and configures
' all of them in one pass, and the public properties expose them, together with nullable
' per-record values, to the rest of the editor. Each input, and the label beside it, is tied to
' the same security group as Save and Delete. Editable inputs get the BusinessRule permission
' type, while the prior-year value gets GridOrInfo.
Option Explicit On
Option Strict On
Option Compare Binary
Option Infer Off

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.Fields.Validation
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers.Database
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace TaxSelfEmploymentExpense_NonUS.Editor
Public Class Fields : Implements IFields
    ''' <summary>
    ''' Kept from the constructor argument; nothing else in this class reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " INITIALIZATION "
    Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title gets a fixed caption, but the subtitle is created without one, so other code
        ' must set its text.
        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Drawing.Color.White,
            .Caption = "Non-US Self-Employment Expense"
            }
        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Drawing.Color.Yellow
            }

        ' Only Close is left out of IsDataAction and out of the security group, so it stays usable
        ' by users who cannot save or delete.
        MainCancelButton = New Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

        MainSaveButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        ' Save and Delete share the security group of the data fields, so access to the buttons
        ' and to the inputs they act on is governed together.
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        MainDeleteButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Delete",
            .Height = 29,
            .DefaultTabStop = False
        }
        MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Accepts 0 through 100,000,000,000. With "n2", 1234.5 is shown as 1,234.50, and the
        ' largest value formats to 18 characters, well within MaxLength 28.
        ExpenseAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "ExpenseAmtTextBox",
            .IsRequired = True,
            .MinValue = 0,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n2",
            .Height = 23
        }
        ExpenseAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' BusinessRule marks this as an editable business input, as opposed to the read-only style
        ' GridOrInfo used for the prior-year amount.
        ExpenseAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.BusinessRule
        ' The trailing "*" in a caption matches IsRequired on its control; the optional
        ' description and prior-year fields have no asterisk.
        ExpenseAmtTextBox_Label = New Label With {.Caption = "Expense Amt: *"}
        ExpenseAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ExpenseTypeIDComboBox = New ComboBox() With {
            .Name = "ExpenseTypeIDComboBox",
            .IsRequired = True,
            .Height = 23
        }
        ExpenseTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ExpenseTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.BusinessRule
        ExpenseTypeIDComboBox_Label = New Label With {.Caption = "Expense Type: *"}
        ExpenseTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Optional free text, capped at 50 characters and with no required flag or range.
        OtherExpenseTextTextBox = New NonMaskedTextBox With {
            .Name = "OtherExpenseTextTextBox",
            .MaxLength = 50,
            .Height = 23
        }
        OtherExpenseTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        OtherExpenseTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.BusinessRule
        OtherExpenseTextTextBox_Label = New Label With {.Caption = "Other Expense Description:"}
        OtherExpenseTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' No IsRequired, MinValue, MaxValue or MaxLength is set here, unlike the expense amount,
        ' and its GridOrInfo type treats it as displayed information.
        PriorYearExpenseAmtUSDTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "PriorYearExpenseAmtUSDTextBox",
            .FormatString = "n2",
            .Height = 23
        }
        PriorYearExpenseAmtUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        PriorYearExpenseAmtUSDTextBox.ControlPermissions.DesignPermissionType = PermissionType.GridOrInfo
        PriorYearExpenseAmtUSDTextBox_Label = New Label With {.Caption = "Prior Year Value (USD):"}
        PriorYearExpenseAmtUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        TaxSelfEmploymentIDComboBox = New ComboBox With {
            .Name = "TaxSelfEmploymentIDComboBox",
            .IsRequired = True,
            .Height = 23
        }
        TaxSelfEmploymentIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TaxSelfEmploymentIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.BusinessRule
        TaxSelfEmploymentIDComboBox_Label = New Label With {.Caption = "Self Employment Business: *"}
        TaxSelfEmploymentIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Currency is the only input built without a label; no label property exists for it, so
        ' any caption must come from elsewhere.
        CurrencyIDComboBox = New ComboBox With {
            .Name = "CurrencyIDComboBox",
            .IsRequired = True,
            .Height = 23
        }
        CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        CurrencyIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.BusinessRule
    End Sub
#End Region

    'MISC
    Public Property HeaderPanelTitleLabel() As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel() As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor never assigns this label, so it is Nothing until other code sets it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel() As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 4352

    'BUTTONS
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button

    'UNIQUE PROPERTIES
    Public Property HasProformaData As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxSelfEmploymentExpenseID As Integer? = Nothing
    Public Property IsOther As Boolean? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    'FIELDS
    Public Property ExpenseAmtTextBox_Label As Label
    Public Property ExpenseAmtTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property ExpenseTypeIDComboBox_Label As Label
    Public Property ExpenseTypeIDComboBox As ComboBox
    Public Property OtherExpenseTextTextBox_Label As Label
    Public Property OtherExpenseTextTextBox As NonMaskedTextBox
    Public Property PriorYearExpenseAmtUSDTextBox_Label As Label
    Public Property PriorYearExpenseAmtUSDTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property TaxSelfEmploymentIDComboBox_Label As Label
    Public Property TaxSelfEmploymentIDComboBox As ComboBox
    Public Property CurrencyIDComboBox As ComboBox

End Class
End Namespace
