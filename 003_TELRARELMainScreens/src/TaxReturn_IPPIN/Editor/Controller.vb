' Connects the dialog's save and cancel buttons, both IPPIN text boxes and both yes/no combo boxes
' to their BusinessLogic handlers at construction. It therefore needs config.Fields and
' config.BusinessLogic already built, which is why Configuration.Initialise creates it after them.
Namespace TaxReturn_IPPIN.Editor

   Public Class Controller

      Public Sub New(config As Configuration)

         With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.IPPINTextBox.TextChanged, AddressOf .BusinessLogic.IPPINTextBox_TextChanged

            AddHandler .Fields.IPPINYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IPPINYNAnswerIDComboBox_SelectedValueChanged
            AddHandler .Fields.SpouseIPPINTextBox.TextChanged, AddressOf .BusinessLogic.SpouseIPPINTextBox_TextChanged
            AddHandler .Fields.SpouseIPPINYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseIPPINYNAnswerIDComboBox_SelectedValueChanged
         End With

      End Sub

   End Class

End Namespace
