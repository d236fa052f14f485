Namespace TaxReturn_CorrespondenceAddress.Editor

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Each handler is bound to the BusinessLogic instance that config holds at this moment, so a
    ''' BusinessLogic swapped in later would not receive these events.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        ' The three combo boxes report SelectedValueChanged, and the text boxes report
        ' TextChanged, so every keystroke in a text box reaches BusinessLogic.
        AddHandler .Fields.CorrespondenceAddressYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CorrespondenceAddressYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.CorrespondenceApartmentNoTextBox.TextChanged, AddressOf .BusinessLogic.CorrespondenceApartmentNoTextBox_TextChanged
        AddHandler .Fields.CorrespondenceCountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CorrespondenceCountryIDComboBox_SelectedValueChanged
        AddHandler .Fields.CorrespondenceCountyTextBox.TextChanged, AddressOf .BusinessLogic.CorrespondenceCountyTextBox_TextChanged
        AddHandler .Fields.CorrespondencePostCodeTextBox.TextChanged, AddressOf .BusinessLogic.CorrespondencePostCodeTextBox_TextChanged
        AddHandler .Fields.CorrespondenceStreetAddressTextBox.TextChanged, AddressOf .BusinessLogic.CorrespondenceStreetAddressTextBox_TextChanged
        AddHandler .Fields.CorrespondenceTownTextBox.TextChanged, AddressOf .BusinessLogic.CorrespondenceTownTextBox_TextChanged
        AddHandler .Fields.CorrespondenceUSStateIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CorrespondenceUSStateIDComboBox_SelectedValueChanged
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        ' Cancel is routed to CancelButton_Click, while Save is routed to MainSaveButton_Click;
        ' renaming either handler means editing its line here as well.
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With
    End Sub
  End Class

End Namespace
