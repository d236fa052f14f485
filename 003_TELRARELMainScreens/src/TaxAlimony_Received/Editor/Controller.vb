' Connects the editor's buttons and the change events of its date picker, amount box and two combo
' boxes to handlers in the configuration's BusinessLogic.
Namespace TaxAlimony_Received.Editor

Public Class Controller

  ''' <summary>
  ''' Handlers are attached once here and not removed. Fields and BusinessLogic must already exist.
  ''' </summary>
  Public Sub New(config As Configuration)

    With config
      AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      ' The casts expose the ValueChanged and TextChanged events of the concrete control types.
      AddHandler CType(.Fields.AgreementDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.AgreementDateDatePicker_ValueChanged
      AddHandler CType(.Fields.AlimonyAmtTextBox, RalnoRo.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.AlimonyAmtTextBox_TextChanged
      AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
      AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
    End With

  End Sub

End Class

End Namespace
