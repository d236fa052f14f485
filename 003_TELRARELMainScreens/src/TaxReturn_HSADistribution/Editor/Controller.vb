' Hooks the editor's controls to the business-logic handlers held in the configuration. The save
' and cancel button clicks, the expense amount's text changes and the yes/no combo box's selection
' changes are all attached once, when the Controller is constructed.
Option Explicit On
Option Infer Off
Option Strict On
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes


Namespace TaxReturn_HSADistribution.Editor


Public Class Controller

  Public Sub New(config As Configuration)
    With config

      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler CType(.Fields.HSADistributionExpenseAmtTextBox, MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.HSADistributionExpenseAmtTextBox_TextChanged
      AddHandler .Fields.HSADistributionYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HSADistributionYNAnswerIDComboBox_SelectedValueChanged
    End With
  End Sub


End Class

End Namespace
