Namespace TaxHomeHistory.Editor
    ''' <summary>
    ''' Connects the buttons and value-change events to BusinessLogic. Fields and BusinessLogic must
    ''' already exist when this runs.
    ''' </summary>
    Public Class Controller
        ''' <summary>
        ''' Wires each control's event to one handler on the configuration's BusinessLogic, so every
        ''' click or value change is handled by that shared instance and not by Controller itself.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config
                ' Nothing here removes these subscriptions, so building a second Controller with
                ' the same config attaches each handler again, and each event then runs it twice.
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.CountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CountryIDComboBox_SelectedValueChanged
                AddHandler .Fields.StartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.StartDateDatePicker_ValueChanged
                AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
            End With
        End Sub
    End Class
End Namespace
