' Connects the editor's button clicks and field change events to the matching BusinessLogic
' handlers, all in its constructor, and keeps no state of its own. It needs the configuration's
' Fields and BusinessLogic to exist already, and Initialise creates Controller after both.
Option Explicit On
Option Infer Off
Option Strict On

Namespace TaxEmployer.Editor
 Public Class Controller

  Sub New(config As Configuration)
   With config
    ' AddHandler adds a new subscription on each call, so a second Controller built on the same
    ' Fields would run every handler twice per event.
    AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
    AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
    AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
    AddHandler .Fields.Main_EditEmployerAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITEMPLOYERADDRESSBUTTON_Click
    AddHandler .Fields.DefaultCurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultCurrencyIDComboBox_SelectedValueChanged
    AddHandler .Fields.EmployerNameTextBox.TextChanged, AddressOf .BusinessLogic.EmployerNameTextBox_TextChanged
    AddHandler .Fields.EmployerTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EmployerTypeIDComboBox_SelectedValueChanged
    AddHandler .Fields.EmploymentEndDateDatePicker.ValueChanged, AddressOf .BusinessLogic.EmploymentEndDateDatePicker_ValueChanged
    AddHandler .Fields.EmploymentStartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.EmploymentStartDateDatePicker_ValueChanged
    AddHandler .Fields.OtherEmployerTypeNameTextBox.TextChanged, AddressOf .BusinessLogic.OtherEmployerTypeNameTextBox_TextChanged
    AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
   End With
  End Sub 'New

 End Class 'Controller
End Namespace 'TELRAREL.Main.Screens.TaxEmployer.Editor
