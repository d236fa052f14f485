Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports Telerik.WinControls.UI
Namespace TaxExpense_NonUSExpense.Editor
	''' <summary>
    ''' Editor Fields Controls
    ''' </summary>
    Public Class Fields
        Implements IFields

		''' <summary>
		''' Configuration passed in at construction. It is held read-only for the life of this field
		''' set.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Every control is created only here, because the properties below have no initializers.
		''' HeaderPanelUserInfoLabel is never assigned in this class, so it stays Nothing unless set
		''' from outside.
		''' </summary>
		Sub New(configuration As Configuration)
'			REQUIRED: Set the screen potential friendly name. (new instance)
'			Example: "Account > Client Tax Preparers"
			_cfg = configuration
			' The title caption is fixed text. The subtitle label below gets only a font and
			' colour and no caption.
			HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
				.Font = StyleHelper.GetFont(14.0F, False, False),
				.ForeColor = Color.White,
				.Caption = "Non-US Expense"
				}
			HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {
				.Font = StyleHelper.GetFont(12.0F, False, False),
				.ForeColor = Color.Yellow
				}


			' Unlike Save and Delete, Close has no IsDataAction flag and no security group.
			MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
				.Name = "CancelButton",
				.Caption = "&Close",
				.Height = 29,
				.DefaultTabStop = False
				}

			MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
				.IsDataAction = True,
				.Caption = "&Save",
				.Height = 29,
				.DefaultTabStop = False
				}

			' Save, Delete and every field and label on this screen use the same group, "TDO
			' Submissions". Renaming the group means changing every one of these lines.
			MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
				.IsDataAction = True,
				.Caption = "&Delete",
				.Height = 29,
				.DefaultTabStop = False
				}
			' Delete is gated by the same group as Save, so whoever can save can also delete.
			MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' IsRequired matches the asterisk in the "Currency: *" caption. Keep the two in step
            ' when making a field optional or required.
            CurrencyIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
               .Name ="CurrencyIDComboBox",
               .IsRequired = True,
               .Height = 23
            }


            CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The editable inputs share the DataReadOnly design permission. The prior-year amount
            ' is the one exception.
            CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataReadOnly

            CurrencyIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Currency: *"}
            CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The range is 0 to 100,000,000,000, so negative amounts fall outside it. MaxLength 28
            ' matches the decimal(28, 2) column noted on the property. "n2" shows two decimals, so
            ' 1234.5 displays as 1,234.50 under a culture using comma grouping.
            ExpenseAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
               .Name ="ExpenseAmtTextBox",
               .IsRequired = True,
               .MinValue = 0D,
               .MaxValue = 100000000000D,
               .MaxLength = 28,
               .FormatString = "n2",
               .Height = 23
            }


            ExpenseAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ExpenseAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataReadOnly

            ExpenseAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Expense Amt: *"}
            ExpenseAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' MaxLength 65 matches the nvarchar(65) OtherExpenseText column. The field is not
            ' required, and its caption has no asterisk.
            OtherExpenseTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
               .Name ="OtherExpenseTextTextBox",
               .MaxLength = 65,
               .Height = 23
            }


            OtherExpenseTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            OtherExpenseTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataReadOnly

            OtherExpenseTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Other Expense Description:"}
            OtherExpenseTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Unlike ExpenseAmt, this box has no MinValue, MaxValue, MaxLength or IsRequired. Only
            ' the "n2" display format is set.
            PriorYearExpenseAmtUSDTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
               .Name ="PriorYearExpenseAmtUSDTextBox",
               .FormatString = "n2",
               .Height = 23
            }


            PriorYearExpenseAmtUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' This box uses PermissionType.ReadOnly, not the DataReadOnly used by the other
            ' inputs.
            PriorYearExpenseAmtUSDTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

            PriorYearExpenseAmtUSDTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Expense Amount Prior Year Value (USD):"}
            PriorYearExpenseAmtUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' ExpenseTypeID maps to TaxExpenseAllocation, a different table from the TaxExpense
            ' fields above.
            ExpenseTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {
               .Name ="ExpenseTypeIDComboBox",
               .IsRequired = True,
               .Height = 23
            }


            ExpenseTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ExpenseTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DataReadOnly

            ' The asterisk marks the IsRequired flag set on the combo box above.
            ExpenseTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Expense Type: *"}
            ExpenseTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        End Sub

        ''' <summary>
        ''' Editor's Main Label
        ''' </summary>
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' Optional Subtitle Label
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Optional User Info Label
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
		''' <summary>
		''' Editor's security permission setup using a unique ID, with each Editor mapping to ScreenNames.AppScreenID
		''' </summary>
		Public Property AppScreenID As Int32? = 4976
		''' <summary>
        ''' Main Save Button
        ''' </summary>
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Main Cancel Button
        ''' </summary>
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Main Delete Button
        ''' </summary>
        Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' Global Editor control to assert if the lookup dataset has a selected Expense Category
        ''' </summary>
        Public Property ExpenseCategoryID As Int32? = Nothing
        ''' <summary>
        ''' Global Editor control to assert if the lookup dataset has Proforma records
        ''' </summary>
        Public Property HasProformaData As Boolean? = Nothing
        ''' <summary>
        ''' Global Editor control to assert if the lookup dataset has Selected Tax Expense
        ''' </summary>
        Public Property TaxExpenseID As Int32? = Nothing
        ''' <summary>
        ''' Global Editor control to assert if the lookup dataset has Selected TaxReturn
        ''' </summary>
        Public Property TaxReturnID As Int32? = Nothing
        ''' <summary>
		''' Global Editor control to assert if the lookup dataset has a selected TaxReturnStatus
		''' </summary>
		Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
		''' <summary>
		''' Global Editor control to assert if the selected expense is an Other expense
		''' </summary>
		Public Property IsOther As Boolean? = Nothing

        ' ''''''''''''''''''''''''''''''''''''
        ' Tax Expense
        ' ''''''''''''''''''''''''''''''''''''

        ''' <summary>
        ''' Editor Target Fields:
        ''' -----------------------------------------------------------------------------------------
        ''' [TaxExpense].[CurrencyID] (int) | Default: (50) [Nullable]
        ''' -----------------------------------------------------------------------------------------
        ''' </summary>
        Public Property CurrencyIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Friendly Name: CurrencyIDComboBox
        ''' DataMap Target: TaxExpense.CurrencyID
        ''' </summary>
        Public Property CurrencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' Editor Target Fields:
        ''' -----------------------------------------------------------------------------------------
        ''' [TaxExpense].[ExpenseAmt] (decimal(28, 2)) | Default: (0) [Nullable]
        ''' -----------------------------------------------------------------------------------------
        ''' </summary>
        Public Property ExpenseAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Friendly Name: ExpenseAmtTextBox
        ''' DataMap Target: TaxExpense.ExpenseAmt
        ''' </summary>
        Public Property ExpenseAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        ''' <summary>
        ''' Editor Target Fields:
        ''' -----------------------------------------------------------------------------------------
        ''' [TaxExpense].[OtherExpenseText] (nvarchar(65)) | Default: (NULL) [Nullable]
        ''' -----------------------------------------------------------------------------------------
        ''' </summary>
        Public Property OtherExpenseTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Friendly Name: OtherExpenseTextTextBox
        ''' DataMap Target: TaxExpense.OtherExpenseText
        ''' </summary>
        Public Property OtherExpenseTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Editor Target Fields:
        ''' -----------------------------------------------------------------------------------------
        ''' [TaxExpense].[PriorYearExpenseAmtUSD] (decimal(28, 2)) | Default: (NULL) [Nullable]
        ''' -----------------------------------------------------------------------------------------
        ''' </summary>
        Public Property PriorYearExpenseAmtUSDTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Friendly Name: PriorYearExpenseAmtUSDTextBox
        ''' DataMap Target: TaxExpense.PriorYearExpenseAmtUSD
        ''' </summary>
        Public Property PriorYearExpenseAmtUSDTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

        ' ''''''''''''''''''''''''''''''''''''
        ' Tax Expense Allocation
        ' ''''''''''''''''''''''''''''''''''''

        ''' <summary>
        ''' Editor Target Fields:
        ''' -----------------------------------------------------------------------------------------
        ''' [TaxExpenseAllocation].[ExpenseTypeID] (int) | Default: (NULL) [Nullable]
        ''' -----------------------------------------------------------------------------------------
        ''' </summary>
        Public Property ExpenseTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Friendly Name: ExpenseTypeIDComboBox
        ''' DataMap Target: TaxExpenseAllocation.ExpenseTypeID
        ''' </summary>
        Public Property ExpenseTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    End Class
End Namespace
