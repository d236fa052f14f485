' Routes user actions on the non-US fund editor to the configuration's business-logic object by
' attaching its handlers to the save and close buttons, the notes text change and the yes/no
' answer selection change.
Namespace TaxReturn_NonUSFund.Editor
  Public Class Controller
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.NonUSFundNotesTextBox.TextChanged, AddressOf .BusinessLogic.NonUSFundNotesTextBox_TextChanged
        AddHandler .Fields.NonUSFundYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSFundYNAnswerIDComboBox_SelectedValueChanged
      End With
    End Sub
  End Class
End Namespace
