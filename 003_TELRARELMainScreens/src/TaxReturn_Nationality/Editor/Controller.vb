Namespace TaxReturn_Nationality.Editor

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Reads config.Fields and config.BusinessLogic straight away, so both must be non-Nothing on
    ''' entry. No handler is removed here, so a second Controller on the same Configuration would
    ''' run every BusinessLogic handler twice per event.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.Main_ClearProformaInfoButton.Click, AddressOf .BusinessLogic.Main_ClearProformaInfoButton_Click
        ' All ten combo boxes report through SelectedValueChanged, each to a handler of its own.
        AddHandler .Fields.ExpatriatedYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExpatriatedYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.GreenCardYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.GreenCardYNAnswerIDComboBox_SelectedValueChanged
        ' Each of the two date pickers reports through ValueChanged, with separate handlers for
        ' the end and start dates.
        AddHandler .Fields.LivedUSEndDateDatePicker.ValueChanged, AddressOf .BusinessLogic.LivedUSEndDateDatePicker_ValueChanged
        AddHandler .Fields.LivedUSStartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.LivedUSStartDateDatePicker_ValueChanged
        AddHandler .Fields.LivedUSYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LivedUSYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.NationalityCountry1IDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NationalityCountry1IDComboBox_SelectedValueChanged
        AddHandler .Fields.NationalityCountry2IDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NationalityCountry2IDComboBox_SelectedValueChanged
        AddHandler .Fields.NationalityCountry3IDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NationalityCountry3IDComboBox_SelectedValueChanged
        AddHandler .Fields.NationalityTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NationalityTypeIDComboBox_SelectedValueChanged
        AddHandler .Fields.UserDependentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UserDependentYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.USIncomeYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USIncomeYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.VisaTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.VisaTypeIDComboBox_SelectedValueChanged
        ' TextChanged fires on every change to the text, so this handler runs on each edit while
        ' the user types.
        AddHandler .Fields.VisaTypeTextTextBox.TextChanged, AddressOf .BusinessLogic.VisaTypeTextTextBox_TextChanged
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        ' The cancel click goes to a handler named CancelButton_Click, while
        ' Configuration.IsCancelButtonActive checks for a control whose Name is "CancelButton".
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With
    End Sub
  End Class

End Namespace
