' Wires the editor's save and cancel buttons and its notes and yes/no answer inputs to the
' BusinessLogic handlers, so construct it once per configuration: each call adds another
' subscription.
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace TaxReturn_SIPP.Editor
Public Class Controller

  Public Sub New(config as Configuration)
    With config 
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      AddHandler .Fields.SIPPNotesTextBox.TextChanged, AddressOf .BusinessLogic.SIPPNotesTextBox_TextChanged
      AddHandler .Fields.SIPPYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SIPPYNAnswerIDComboBox_SelectedValueChanged

    End With
  End Sub
End Class

End Namespace
