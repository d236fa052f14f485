' Connects the editor's buttons and input controls to their BusinessLogic handlers. It is built
' once, when Configuration.Initialise creates it after Fields and BusinessLogic. The handlers then
' run whenever the user presses a button or edits a value.
Imports TELRAREL.Common

Namespace TaxCapitalGainPropertyImprovement.Editor
    Public Class Controller

        Sub New(config As Configuration)

            With config
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
                ' The amount box and date picker are cast to their concrete control types, whose
                ' TextChanged and ValueChanged events are the ones subscribed.
                AddHandler DirectCast(.Fields.ImprovementAmtTextBox, RalnoRo.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.ImprovementAmtTextBox_TextChanged
                AddHandler DirectCast(.Fields.ImprovementDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.ImprovementDateDatePicker_ValueChanged
                AddHandler .Fields.ImprovementTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ImprovementTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.OtherImprovementTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherImprovementTextTextBox_TextChanged

            End With
        End Sub

    End Class
End Namespace
