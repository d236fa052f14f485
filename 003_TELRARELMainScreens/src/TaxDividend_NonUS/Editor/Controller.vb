' Connects the editor's controls to BusinessLogic handlers in its constructor, so configuration's
' Fields and BusinessLogic must already exist when it is built. It keeps no state of its own.
Imports RalnoRo.WinForms

Namespace TaxDividend_NonUS.Editor
Public Class Controller
#Region "New"

  ''' <summary>
  ''' Constructor
  ''' </summary>
  ''' <param name="config">Gets a reference to the parent config class instance</param>
  Public Sub New(ByVal config As TELRAREL.Main.Screens.TaxDividend_NonUS.Editor.Configuration)
    ' The delete, save and cancel buttons get Click handlers; the country, currency and TSJ type
    ' combo boxes listen for SelectedValueChanged, and the dividend, payer and tax text boxes
    ' listen for TextChanged.
    With config
      ' Declare event handlers here
      AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      AddHandler .Fields.CountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountryIDComboBox_SelectedValueChanged
      AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
      AddHandler .Fields.DividendAmtTextBox.TextChanged, AddressOf .BusinessLogic.DividendAmtTextBox_TextChanged
      AddHandler .Fields.PayerNameTextBox.TextChanged, AddressOf .BusinessLogic.PayerNameTextBox_TextChanged
      AddHandler .Fields.TaxAmtTextBox.TextChanged, AddressOf .BusinessLogic.TaxAmtTextBox_TextChanged
      AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged

    End With
  End Sub

#End Region

End Class
End Namespace
