' Builds and holds the controls and context values for the FEIE expense editor, and implements
' IFields so the framework can reach the header labels. The constructor creates the header labels,
' three main buttons and four input fields, each with a label. Inputs are configured on a local
' instance and published through their property. Security settings are then applied through that
' property. Required inputs (currency, amount, expense type) are paired with labels ending in an
' asterisk, while the optional description label has none. The nullable ID and flag properties
' start empty and carry record context for whatever code fills them.
Namespace TaxExpense_FEIEExpense.Editor
Public Class Fields
   Implements RalnoRo.WinForms.Interfaces.IFields

   ''' <summary>
   ''' Set once from the constructor argument and never reassigned.
   ''' </summary>
   Private ReadOnly _cfg As Configuration

   Public Sub New(configuration As Configuration)
      _cfg = configuration

      ' The title gets fixed text in a white 14-point font; the subtitle below gets only a font
      ' and colour, so its caption is left for other code to set.
      Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
         .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
         .ForeColor = System.Drawing.Color.White,
         .Caption = "FEIE Expense"
         }

      Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
         .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
         .ForeColor = System.Drawing.Color.Yellow
         }

      ' Close is the only main button given a Name and the only one neither flagged IsDataAction
      ' nor placed in a security group.
      Dim objMainCancelButton As New RalnoRo.WinForms.Controls.Buttons.Button With {
         .Name = "CancelButton",
         .Caption = "&Close"
         }
      objMainCancelButton.Height = 29
         objMainCancelButton.DefaultTabStop = False
      Me.MainCancelButton = objMainCancelButton


      ' Save and Delete are both marked as data actions and put in the same security group that
      ' every input field and label below uses.
      Dim objMainSaveButton As New RalnoRo.WinForms.Controls.Buttons.Button With {
         .IsDataAction = True,
         .Caption = "&Save"
         }
      objMainSaveButton.Height = 29
         objMainSaveButton.DefaultTabStop = False
      Me.MainSaveButton = objMainSaveButton
         Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      Dim objMainDeleteButton As New RalnoRo.WinForms.Controls.Buttons.Button With {
         .IsDataAction = True,
         .Caption = "&Delete"
         }
      objMainDeleteButton.Height = 29
         objMainDeleteButton.DefaultTabStop = False
      Me.MainDeleteButton = objMainDeleteButton
      Me.MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

         ' Each input follows the same order: configure the local instance, assign it to its
         ' property, then set SecurityGroup and DesignPermissionType through that property, which
         ' must already hold the control by then.
         Dim objCurrencyIDComboBox As New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CurrencyIDComboBox"}
         objCurrencyIDComboBox.IsRequired = True
         objCurrencyIDComboBox.Height = 23
         Me.CurrencyIDComboBox = objCurrencyIDComboBox
         Me.CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
         Me.CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Modifiable

         ' Labels of required inputs end in " *"; labels get a security group but no design
         ' permission type.
         Me.CurrencyIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Currency: *"}
      Me.CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

         ' The amount accepts 0 through 100,000,000,000 and is formatted with "n2", so 1234.5
         ' shows as 1,234.50 under a culture using comma grouping and a period decimal point.
         ' MaxLength limits typed text to 28 characters, separate from that range.
         Dim objExpenseAmtTextBox As New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "ExpenseAmtTextBox"}
         objExpenseAmtTextBox.IsRequired = True
         objExpenseAmtTextBox.MinValue = 0
         objExpenseAmtTextBox.MaxValue = 100000000000D
         objExpenseAmtTextBox.MaxLength = 28
         objExpenseAmtTextBox.FormatString = "n2"
         objExpenseAmtTextBox.Height = 23
         Me.ExpenseAmtTextBox = objExpenseAmtTextBox
         Me.ExpenseAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
         Me.ExpenseAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Modifiable

         Me.ExpenseAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Expense Amt: *"}
      Me.ExpenseAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

         ' Optional free text: not marked required, capped at 65 characters, and its label carries
         ' no asterisk.
         Dim objOtherExpenseTextTextBox As New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "OtherExpenseTextTextBox"}
         objOtherExpenseTextTextBox.MaxLength = 65
         objOtherExpenseTextTextBox.Height = 23
         Me.OtherExpenseTextTextBox = objOtherExpenseTextTextBox
         Me.OtherExpenseTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
         Me.OtherExpenseTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Modifiable

         Me.OtherExpenseTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Other Expense Description:"}
      Me.OtherExpenseTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

         Dim objExpenseTypeIDComboBox As New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ExpenseTypeIDComboBox"}
         objExpenseTypeIDComboBox.IsRequired = True
         objExpenseTypeIDComboBox.Height = 23
         Me.ExpenseTypeIDComboBox = objExpenseTypeIDComboBox
         Me.ExpenseTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
         Me.ExpenseTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Modifiable

         Me.ExpenseTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Expense Type: *"}
      Me.ExpenseTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
   End Sub

   ''' <summary>
   ''' Only the three header labels implement IFields members; HeaderPanelUserInfoLabel is not
   ''' created by the constructor and stays Nothing until assigned elsewhere.
   ''' </summary>
   Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

   Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

   Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

   ''' <summary>
   ''' Defaults to 4180 on every new instance; being nullable, it can also be cleared.
   ''' </summary>
   Public Property AppScreenID() As Nullable(Of Integer) = 4180

   Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button

   Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

   Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

   ''' <summary>
   ''' These context values start as Nothing; reading .Value while empty throws, so test HasValue
   ''' first.
   ''' </summary>
   Public Property ExpenseCategoryID() As Nullable(Of Integer) = Nothing

   Public Property TaxExpenseID() As Nullable(Of Integer) = Nothing

   Public Property TaxReturnID() As Nullable(Of Integer) = Nothing

   Public Property TaxReturnStatusID_IsFinal() As Nullable(Of Boolean) = Nothing

   Public Property IsOther() As Nullable(Of Boolean) = Nothing

   Public Property CurrencyIDComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

   Public Property CurrencyIDComboBox() As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

   Public Property ExpenseAmtTextBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

   Public Property ExpenseAmtTextBox() As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

   Public Property OtherExpenseTextTextBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

   Public Property OtherExpenseTextTextBox() As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

   Public Property ExpenseTypeIDComboBox_Label() As RalnoRo.WinForms.Controls.Labels.Label

   Public Property ExpenseTypeIDComboBox() As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

End Class
End Namespace
