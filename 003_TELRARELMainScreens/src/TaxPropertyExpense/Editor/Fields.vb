' Builds the complete set of controls for a rental-expense editor screen: header labels,
' Close/Save/Delete buttons, and a labelled input control for each editable expense value. The
' constructor creates each control with its caption, height, input limits and permission settings.
' It binds no data and loads no list items. The nullable record properties (expense ID, return ID,
' final-status flag, proforma flag) start as Nothing. Every input control and its label, plus the
' Save and Delete buttons, share the "TDO Submissions" security group. The header labels and the
' Close button do not.
Imports RalnoRo.WinForms.Controls

Namespace TaxPropertyExpense.Editor

    ''' <summary>
    ''' Only the three header labels are mapped to IFields members. The buttons, record IDs and
    ''' input controls are reachable only through this class's own type.
    ''' </summary>
    Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Stored from the constructor argument for the lifetime of the instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' This nullable property has a fixed default, so a caller can overwrite it or set it to
        ''' Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4350
        Public Property MainSaveButton As Buttons.Button
        Public Property MainCancelButton As Buttons.Button
        Public Property MainDeleteButton As Buttons.Button
        ''' <summary>
        ''' Nullable Boolean, so Nothing stays distinguishable from an explicit False.
        ''' </summary>
        Public Property HasProformaData As Boolean? = Nothing


        Public Property TaxPropertyExpenseID As Integer? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        ''' <summary>
        ''' Like HasProformaData, this stays Nothing until some caller assigns it, so readers must
        ''' handle three states.
        ''' </summary>
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing


        Public Property ExpenseAmtTextBox_Label As Labels.Label
        ''' <summary>
        ''' Created as a required decimal box limited to 0 through 100,000,000,000. It uses format
        ''' "n2", so a value such as 1234.5 shows as 1,234.50.
        ''' </summary>
        Public Property ExpenseAmtTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property OtherExpenseTextTextBox_Label As Labels.Label
        Public Property OtherExpenseTextTextBox As TextBoxes.NonMaskedTextBox
        Public Property PriorYearExpenseAmtUSDTextBox_Label As Labels.Label
        Public Property PriorYearExpenseAmtUSDTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property TaxPropertyIDComboBox_Label As Labels.Label
        Public Property TaxPropertyIDComboBox As ComboBoxes.ComboBox
        Public Property CurrencyIDComboBox_Label As Labels.Label
        Public Property CurrencyIDComboBox As ComboBoxes.ComboBox
        Public Property ExpenseTypeIDComboBox_Label As Labels.Label
        Public Property ExpenseTypeIDComboBox As ComboBoxes.ComboBox


        Sub New(configuration As Configuration)
            _cfg = configuration


            ' Only the title label gets a fixed caption. The subtitle below is styled but left
            ' without text.
            HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With
                {
                    .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White,
                    .Caption = "Rental Expense"
                }

            HeaderPanelSubTitleLabel = New Labels.Label With
                {
                    .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                    .ForeColor = Color.Yellow
                }


            ' Unlike Save and Delete, this button is not marked IsDataAction and gets no security
            ' group.
            MainCancelButton = New Buttons.Button With
               {
                   .Name = "CancelButton",
                   .Height = 29,
                   .DefaultTabStop = False,
                   .Caption = "&Close"
               }


            MainSaveButton = New Buttons.Button With
                {
                    .IsDataAction = True,
                    .Height = 29,
                    .DefaultTabStop = False,
                    .Caption = "&Save"
                }
            ' VB object initializers can only assign the new object's own members, not nested
            ' paths such as ControlPermissions.SecurityGroup. The group is therefore set in a
            ' separate statement after construction, and the same pattern repeats for every
            ' control below.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"


            MainDeleteButton = New Buttons.Button With
                {
                    .IsDataAction = True,
                    .Height = 29,
                    .DefaultTabStop = False,
                    .Caption = "&Delete"
                }
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"


            'COLLECTION FIELDS DECLARATIONS

            ExpenseAmtTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "ExpenseAmtTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
            ' The control is constructed just above with IsRequired, and its DesignPermissionType
            ' is also set to Required.
            ExpenseAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ExpenseAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            ' Captions ending in "*" appear only on labels whose control was created with
            ' IsRequired = True.
            ExpenseAmtTextBox_Label = New Labels.Label With {.Caption = "Expense Amt: *"}
            ExpenseAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Capped at 50 characters with no IsRequired flag, and its caption has no "*". Its
            ' DesignPermissionType is still set to Required below.
            OtherExpenseTextTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "OtherExpenseTextTextBox", .MaxLength = 50, .Height = 23}
            OtherExpenseTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            OtherExpenseTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            OtherExpenseTextTextBox_Label = New Labels.Label With {.Caption = "Other Expense Description:"}
            OtherExpenseTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' No IsRequired, MinValue, MaxValue or MaxLength is set here, so only the "n2" format
            ' and height apply. Its permission type is EditableRequired rather than Required.
            PriorYearExpenseAmtUSDTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "PriorYearExpenseAmtUSDTextBox", .FormatString = "n2", .Height = 23}
            PriorYearExpenseAmtUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            PriorYearExpenseAmtUSDTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.EditableRequired
            PriorYearExpenseAmtUSDTextBox_Label = New Labels.Label With {.Caption = "Prior Year Expense Amt (USD):"}
            PriorYearExpenseAmtUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The three combo boxes are created empty and required. Their items are not supplied
            ' in this constructor.
            TaxPropertyIDComboBox = New ComboBoxes.ComboBox With {.Name = "TaxPropertyIDComboBox", .IsRequired = True, .Height = 23}
            TaxPropertyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TaxPropertyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            TaxPropertyIDComboBox_Label = New Labels.Label With {.Caption = "Rental Property: *"}
            TaxPropertyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            CurrencyIDComboBox = New ComboBoxes.ComboBox With {.Name = "CurrencyIDComboBox", .IsRequired = True, .Height = 23}
            CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            CurrencyIDComboBox_Label = New Labels.Label With {.Caption = "Currency: *"}
            CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ExpenseTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "ExpenseTypeIDComboBox", .IsRequired = True, .Height = 23}
            ExpenseTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ExpenseTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required
            ExpenseTypeIDComboBox_Label = New Labels.Label With {.Caption = "Expense Type: *"}
            ExpenseTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub


    End Class

End Namespace
