' Connects the dialog's button clicks, the notes text changes and both combo box value changes to
' the matching handlers on BusinessLogic, so all event logic lives there.
Namespace TaxReturn_LifeInsurance.Editor
Public Class Controller

    ''' <summary>
    ''' Requires Fields and BusinessLogic to exist on the configuration already; Initialise creates
    ''' both before the Controller, and each construction adds the handlers again.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        With config
            '****************************************************************************************************************
            ' All control events related to the Dialog are to be hooked up in this control.
            '****************************************************************************************************************
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.LifeInsuranceNotesTextBox.TextChanged, AddressOf .BusinessLogic.LifeInsuranceNotesTextBox_TextChanged
            AddHandler .Fields.LifeInsuranceTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LifeInsuranceTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.LifeInsuranceYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LifeInsuranceYNAnswerIDComboBox_SelectedValueChanged

        End With

    End Sub
End Class
End Namespace
