' Connects the editor's controls to its business logic: the save and close buttons, the notes text
' box and the yes/no combo each forward their event to a matching handler on the configuration's
' BusinessLogic object.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_VirtualCurrency.Editor
Public Class Controller
    Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.VirtualCurrencyNotesTextBox.TextChanged, AddressOf .BusinessLogic.VirtualCurrencyNotesTextBox_TextChanged
            AddHandler .Fields.VirtualCurrencyYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.VirtualCurrencyYNAnswerIDComboBox_SelectedValueChanged
        End With
    End Sub
End Class
End Namespace
