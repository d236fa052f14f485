' Wires the editor's buttons, text boxes and combo boxes to the matching handlers on
' BusinessLogic, so user actions on the Fields controls flow into the business logic. The
' constructor relies on Configuration having already built Fields and BusinessLogic, and
' Configuration creates it only once.
Namespace TaxInterest_NonUS.Editor
    Public Class Controller
      Public Sub New(config As Configuration)

        With config

          AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
          AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
          AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
          
          AddHandler .Fields.BankAccountNoTextBox.TextChanged, AddressOf .BusinessLogic.BankAccountNoTextBox_TextChanged
          ' The account number box is the only control that also gets a Validated handler, so it
          ' reacts both while typing and after a value passes validation on leaving.
          AddHandler .Fields.BankAccountNoTextBox.Validated, AddressOf .BusinessLogic.BankAccountNoTextBox_Validated
          
          AddHandler .Fields.BankNameTextBox.TextChanged, AddressOf .BusinessLogic.BankNameTextBox_TextChanged
          
          AddHandler .Fields.CountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountryIDComboBox_SelectedValueChanged
          
          AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
          
          AddHandler .Fields.InterestAmtTextBox.TextChanged, AddressOf .BusinessLogic.InterestAmtTextBox_TextChanged
          
          AddHandler .Fields.TaxAmtTextBox.TextChanged, AddressOf .BusinessLogic.TaxAmtTextBox_TextChanged
          
          AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
          
        End With
      End Sub
    End Class

End Namespace
