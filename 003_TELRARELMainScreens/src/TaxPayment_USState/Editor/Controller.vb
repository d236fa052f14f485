' Connects the editor's controls to their BusinessLogic handlers in one place. Building a
' Controller attaches Click handlers for Delete, Save and Cancel, and change handlers for the four
' combo boxes, the amount box and the date picker. It keeps no state of its own.
Namespace TaxPayment_USState.Editor
Public Class Controller

#Region "Constructor"

    ''' <summary>
    ''' Relies on config.Fields and config.BusinessLogic already existing, which
    ''' Configuration.Initialise ensures by building both first.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.PaymentBasisTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PaymentBasisTypeIDComboBox_SelectedValueChanged
            ' The amount box and date picker are cast to their concrete types to reach TextChanged
            ' and ValueChanged, and a field of any other type would make CType throw here.
            AddHandler CType(.Fields.TaxAmtTextBox, RalnoRo.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.TaxAmtTextBox_TextChanged
            AddHandler CType(.Fields.TaxDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.TaxDateDatePicker_ValueChanged
            AddHandler .Fields.TaxPaymentTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxPaymentTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.USStateIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USStateIDComboBox_SelectedValueChanged
        End With
    End Sub

#End Region

End Class
End Namespace
