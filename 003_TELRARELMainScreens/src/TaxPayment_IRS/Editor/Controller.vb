' Attaches the editor's control events to BusinessLogic handlers when it is constructed: clicks on
' the delete, save and cancel buttons, value changes on both combo boxes and the date picker, and
' text changes in the tax amount box. It reads Fields and BusinessLogic from the configuration, so
' both must already exist.
Option Infer Off
Option Explicit On
Option Strict On

Namespace TaxPayment_IRS.Editor
    Public Class Controller
        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.PaymentBasisTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PaymentBasisTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.TaxAmtTextBox.TextChanged, AddressOf .BusinessLogic.TaxAmtTextBox_TextChanged
                AddHandler .Fields.TaxDateDatePicker.ValueChanged, AddressOf .BusinessLogic.TaxDateDatePicker_ValueChanged
                AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
            End With
        End Sub

    End Class

End Namespace
