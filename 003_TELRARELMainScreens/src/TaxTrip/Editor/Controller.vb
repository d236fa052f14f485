' Connects the screen's buttons and editable controls to their handlers in BusinessLogic when the
' controller is constructed. Fields and BusinessLogic must already exist on the configuration,
' which is why Initialise creates them before creating the Controller.
Namespace TaxTrip.Editor

''' <summary>
''' Controller Actions
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="config"></param>
    Public Sub New(config As Configuration)

        With config

            ' MainMenuBar
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' Header - Action Bar

            AddHandler .Fields.ArrivalDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ArrivalDateDatePicker_ValueChanged
            AddHandler .Fields.DepartureDateDatePicker.ValueChanged, AddressOf .BusinessLogic.DepartureDateDatePicker_ValueChanged
            ' Handlers are only ever added here, so building a second Controller over the same
            ' fields would attach each handler twice.
            AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.WorkingDaysTextBox.TextChanged, AddressOf .BusinessLogic.WorkingDaysTextBox_TextChanged

        End With

    End Sub

End Class

End Namespace
