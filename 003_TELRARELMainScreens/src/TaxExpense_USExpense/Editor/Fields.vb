' Builds the controls and context values for a US expense editor screen. The constructor creates
' the header labels, the close, save and delete buttons, and the expense input controls with their
' captions. Every control except the header labels and the close button is placed in the "TDO
' Submissions" security group. The input fields also get a design permission type that marks them
' Required or only Visible. The nullable properties below the controls carry record context such
' as IDs and flags, and nothing in this class reads or sets them. The control properties are
' filled only by the constructor, so callers must build an instance before reading them.
Imports RalnoRo.WinForms.Controls
Imports System.ComponentModel
Imports TELRAREL.Common.Helpers.Model.Metadata
Imports System.Drawing.Design
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Helpers

Namespace TaxExpense_USExpense.Editor

Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields

  ''' <summary>
  ''' Assigned once in the constructor and cannot be replaced afterwards because it is ReadOnly.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region " Constructor "

  Sub New(configuration As Configuration)

    Me._cfg = configuration

    Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Font = StyleHelper.GetFont(14, False, False),
      .ForeColor = Color.White,
      .Caption = "US Expense"
    }

    ' No caption is given here, so the subtitle stays blank until other code sets its text.
    Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Font = StyleHelper.GetFont(12, False, False),
      .ForeColor = Color.Yellow
    }

#Region " Main Metaselections Panel "

    ' Unlike save and delete, the close button gets no security group and is not flagged as a data
    ' action, and it is the only button given a Name.
    Me.MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .Name = "CancelButton",
      .Caption = "&Close",
      .Height = 29,
      .DefaultTabStop = False
    }

    Me.MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .IsDataAction = True,
      .Caption = "&Save",
      .Height = 29,
      .DefaultTabStop = False
    }
    Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

    Me.MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
      .IsDataAction = True,
      .Caption = "&Delete",
      .Height = 29,
      .DefaultTabStop = False
    }
    Me.MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

#End Region

#Region " EXPENSE AMT "

    ' Accepts 0 through 100,000,000,000 and displays with the standard "n2" format, so 1234.5
    ' shows as 1,234.50. The largest formatted value, "100,000,000,000.00", is 18 characters and
    ' fits within MaxLength 28. The field is required in three ways: IsRequired on the control,
    ' the Required design permission, and the asterisk in its label.
    Me.ExpenseAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
        .Name = "ExpenseAmtTextBox",
        .IsRequired = True,
        .MinValue = 0D,
        .MaxValue = 100000000000D,
        .MaxLength = 28,
        .FormatString = "n2",
        .Height = 23
    }
    Me.ExpenseAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    Me.ExpenseAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required  'Required

    Me.ExpenseAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "Expense Amt: *"
      }
    Me.ExpenseAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

#End Region

#Region " Other Expense Text "

    ' Limited to 65 characters. It carries the Required design permission, but unlike the amount
    ' and type fields it does not set IsRequired, and its label has no asterisk.
    Me.OtherExpenseTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
        .Name = "OtherExpenseTextTextBox",
        .MaxLength = 65,
        .Height = 23
    }
    Me.OtherExpenseTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    Me.OtherExpenseTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required 'Required

    Me.OtherExpenseTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "Other Expense Description:"
      }
    Me.OtherExpenseTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

#End Region

#Region " Expense Amount Prior Year Value (USD) "

    ' No MinValue, MaxValue or MaxLength is set, unlike the current-year amount. Its design
    ' permission is Visible rather than Required.
    Me.PriorYearExpenseAmtUSDTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
        .Name = "PriorYearExpenseAmtUSDTextBox",
        .FormatString = "n2",
        .Height = 23
    }
    Me.PriorYearExpenseAmtUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    Me.PriorYearExpenseAmtUSDTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible 'Visible

    Me.PriorYearExpenseAmtUSDTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "Expense Amount Prior Year Value (USD):"
    }
    Me.PriorYearExpenseAmtUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

#End Region


#Region " Currency Code "


    ' No caption label is created for this box, and it has no MaxLength. Its design permission is
    ' Visible.
    Me.CurrencyCodeTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
        .Name = "CurrencyCodeTextBox",
        .Height = 23
    }
    Me.CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    Me.CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible 'Visible

#End Region


#Region " EXPENSE TYPE "

    ' Required both through IsRequired and through the Required design permission. Its items are
    ' not loaded in this class.
    Me.ExpenseTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {
        .Name = "ExpenseTypeIDComboBox",
        .IsRequired = True,
        .Height = 23
    }
    Me.ExpenseTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    Me.ExpenseTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Required 'Required

    Me.ExpenseTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
      .Caption = "Expense Type: *"
      }
    Me.ExpenseTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

#End Region

  End Sub

#End Region


#Region " Declared Controls "

  Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel


  Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel


  ''' <summary>
  ''' The constructor never assigns this label, so it stays Nothing until another caller sets it.
  ''' </summary>
  Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel


  ''' <summary>
  ''' Each instance starts with 4977, and callers may overwrite it.
  ''' </summary>
  Public Property AppScreenID As Integer? = 4977


  Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button


  Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button


  Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button


  ''' <summary>
  ''' Nothing means the value is not yet known.
  ''' </summary>
  Public Property CurrencyID As Integer?


  Public Property ExpenseCategoryID As Integer?


  ''' <summary>
  ''' These nullable flags have three states, and Nothing is distinct from False.
  ''' </summary>
  Public Property HasProformaData As Boolean?
  Public Property TaxExpenseID As Integer? = Nothing
  Public Property TaxReturnID As Integer? = Nothing
  Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
  Public Property IsOther As Boolean? = Nothing

  Public Property ExpenseAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  Public Property ExpenseAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

  Public Property OtherExpenseTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  Public Property OtherExpenseTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

  Public Property PriorYearExpenseAmtUSDTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  Public Property PriorYearExpenseAmtUSDTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

  Public Property CurrencyCodeTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

  Public Property ExpenseTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  Public Property ExpenseTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

#End Region

End Class

End Namespace
