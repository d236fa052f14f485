' Wires the editor's controls to BusinessLogic handlers: save and cancel clicks, text changes on
' both bank number boxes, and selection changes on both combo boxes.
Namespace TaxReturn_BankAccount.Editor
Public Class Controller

  ''' <summary>
  ''' This reads config.Fields and config.BusinessLogic, so both must already exist; each new
  ''' Controller adds its handlers again.
  ''' </summary>
  Public Sub New(ByVal config As Configuration)

    With config
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      AddHandler .Fields.USBankAccountNoTextBox.TextChanged, AddressOf .BusinessLogic.USBankAccountNoTextBox_TextChanged
      AddHandler .Fields.USBankAccountTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USBankAccountTypeIDComboBox_SelectedValueChanged
      AddHandler .Fields.USBankRoutingNoTextBox.TextChanged, AddressOf .BusinessLogic.USBankRoutingNoTextBox_TextChanged
      AddHandler .Fields.USBankYNANswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USBankYNANswerIDComboBox_SelectedValueChanged

    End With

  End Sub


End Class
End Namespace
