' Connects the editor's on-screen controls to their handlers. The constructor takes a
' Configuration and subscribes each button's click and each field's change event to the matching
' method on its BusinessLogic, so user actions on Fields go straight to BusinessLogic.
Namespace TaxGift_FromCorp.Editor

    Public Class Controller

#Region " Constructors "

        ''' <summary>
        ''' Fields and BusinessLogic must already exist when this runs, and Configuration.Initialise
        ''' creates both before the Controller. Handlers are added once per Controller, so building
        ''' a second Controller would subscribe every handler again.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config

                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
                AddHandler DirectCast(.Fields.GiftAmtTextBox, RalnoRo.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.GiftAmtTextBox_TextChanged
                AddHandler .Fields.GiftCorpTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.GiftCorpTypeIDComboBox_SelectedValueChanged
                AddHandler DirectCast(.Fields.GiftDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.GiftDateDatePicker_ValueChanged
                AddHandler .Fields.GiftDescTextBox.TextChanged, AddressOf .BusinessLogic.GiftDescTextBox_TextChanged
                AddHandler .Fields.GiftReasonTextTextBox.TextChanged, AddressOf .BusinessLogic.GiftReasonTextTextBox_TextChanged
                AddHandler .Fields.GiftToFromTextTextBox.TextChanged, AddressOf .BusinessLogic.GiftToFromTextTextBox_TextChanged
                AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged

            End With
        End Sub

#End Region

    End Class

End Namespace
