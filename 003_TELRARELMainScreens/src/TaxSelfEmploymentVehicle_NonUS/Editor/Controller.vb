' Wires the editor's delete, save and cancel clicks, the text changes of the three mileage boxes
' and vehicle name, the service date change and the combo selection change to BusinessLogic
' handlers. It needs config.Fields and config.BusinessLogic already built, and every new
' Controller adds the handlers again.
Namespace TaxSelfEmploymentVehicle_NonUS.Editor
Public Class Controller

    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.BusinessMileageCountTextBox.TextChanged, AddressOf .BusinessLogic.BusinessMileageCountTextBox_TextChanged
            AddHandler .Fields.CarServiceDateDatePicker.ValueChanged, AddressOf .BusinessLogic.CarServiceDateDatePicker_ValueChanged
            AddHandler .Fields.CommutingMileageCountTextBox.TextChanged, AddressOf .BusinessLogic.CommutingMileageCountTextBox_TextChanged
            AddHandler .Fields.PersonalMileageCountTextBox.TextChanged, AddressOf .BusinessLogic.PersonalMileageCountTextBox_TextChanged
            AddHandler .Fields.VehicleNameTextBox.TextChanged, AddressOf .BusinessLogic.VehicleNameTextBox_TextChanged
            AddHandler .Fields.TaxSelfEmploymentIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxSelfEmploymentIDComboBox_SelectedValueChanged
        End With
    End Sub

End Class
End Namespace
