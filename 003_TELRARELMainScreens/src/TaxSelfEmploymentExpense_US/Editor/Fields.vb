' Builds the controls and holds the screen state for an editor of a single US self-employment
' expense record. The constructor creates each header label, action button, input control and
' field label once and sets its caption, format, limits and required flag. It ties nearly all of
' them to the "TDO Submissions" security group, and gives each input a design permission type of
' IsRequired or IsVisible. The instance then exposes everything through properties, three of them
' bound to IFields. HeaderPanelUserInfoLabel is not created here, so it stays Nothing unless a
' caller assigns it.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports TELRAREL.Common.Helpers

Namespace TaxSelfEmploymentExpense_US.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Set only by the constructor and read-only afterwards, so the whole instance shares one
    ''' configuration.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "US Self-Employment Expense"
        }

        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' Close is not a data action and gets no security group, unlike Save and Delete below.
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
            }

        ' Save and Delete are flagged IsDataAction and share the permission group with the inputs
        ' they act on.
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
            }
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Delete",
            .Height = 29,
            .DefaultTabStop = False
            }
        MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' ExpenseAmt_USD
        ExpenseAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "ExpenseAmtTextBox",
            .IsRequired = True,
            .MinValue = 0D,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n2",
            .Height = 23
            }
        ExpenseAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The permission-level IsRequired mirrors the control's own IsRequired = True and the
        ' trailing asterisk in its label's caption.
        ExpenseAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.IsRequired

        ExpenseAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "USD Expense Amt: *"
            }
        ExpenseAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' ExpenseTypeID
        ExpenseTypeIDComboBox = New ComboBox With {
            .Name = "ExpenseTypeIDComboBox",
            .IsRequired = True,
            .Height = 23
            }
        ExpenseTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ExpenseTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.IsRequired

        ExpenseTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Expense Type: *"
            }
        ExpenseTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' OtherExpenseText
        OtherExpenseTextTextBox = New NonMaskedTextBox With {
            .Name = "OtherExpenseTextTextBox",
            .MaxLength = 50,
            .Height = 23
            }
        OtherExpenseTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        OtherExpenseTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.IsRequired

        OtherExpenseTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Other Expense Description:"
        }
        OtherExpenseTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' PriorYearExpenseAmtUSD
        PriorYearExpenseAmtUSDTextBox = New MaskedNumericTextBox(Of Decimal) With {
            .Name = "PriorYearExpenseAmtUSDTextBox",
            .FormatString = "n2",
            .Height = 23
            }
        PriorYearExpenseAmtUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        PriorYearExpenseAmtUSDTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.IsVisible

        PriorYearExpenseAmtUSDTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Prior Year Value (USD):"
            }
        PriorYearExpenseAmtUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' TaxSelfEmploymentID
        TaxSelfEmploymentIDComboBox = New ComboBox With {
            .Name = "TaxSelfEmploymentIDComboBox",
            .IsRequired = True,
            .Height = 23
            }
        TaxSelfEmploymentIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TaxSelfEmploymentIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.IsRequired

        TaxSelfEmploymentIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Caption = "Tax Self Employment: *"
            }
        TaxSelfEmploymentIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' CurrencyCode
        CurrencyCodeTextBox = New NonMaskedTextBox With {
            .Name = "CurrencyCodeTextBox",
            .Height = 23
        }
        CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.IsVisible

    End Sub

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ' Screen fields
    Public Property AppScreenID As Integer? = 4351

    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' These nullable Booleans have three states, so Nothing ("not yet known") stays distinct from
    ''' False.
    ''' </summary>
    Public Property HasProformaData As Boolean? = Nothing

    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxSelfEmploymentExpenseID As Integer? = Nothing
    Public Property IsOther As Boolean? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    ' Controls

    Public Property ExpenseAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ExpenseAmtTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property ExpenseTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ExpenseTypeIDComboBox As ComboBox
    Public Property OtherExpenseTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property OtherExpenseTextTextBox As NonMaskedTextBox
    Public Property PriorYearExpenseAmtUSDTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PriorYearExpenseAmtUSDTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property TaxSelfEmploymentIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TaxSelfEmploymentIDComboBox As ComboBox

    Public Property CurrencyCodeTextBox As NonMaskedTextBox


End Class
End Namespace
