' Attaches the editor's button clicks and field change events to BusinessLogic handlers when
' constructed. It reads config.Fields and config.BusinessLogic, so both must already exist.
' Handlers are added and never removed here.
Namespace TaxPFICSale.Editor
    Public Class Controller

        Public Sub New(config As Configuration)

            With config

                ' The delete, save and cancel buttons share the same Click signature, so each can
                ' point directly at its BusinessLogic method.
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.PurchaseValueTextBox.TextChanged, AddressOf .BusinessLogic.PurchaseValueTextBox_TextChanged

                AddHandler .Fields.SaleDateDatePicker.ValueChanged, AddressOf .BusinessLogic.SaleDateDatePicker_ValueChanged

                AddHandler .Fields.SaleNoOfUnitsTextBox.TextChanged, AddressOf .BusinessLogic.SaleNoOfUnitsTextBox_TextChanged

                AddHandler .Fields.SaleValueTextBox.TextChanged, AddressOf .BusinessLogic.SaleValueTextBox_TextChanged

                AddHandler .Fields.SoldInFullYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SoldInFullYNAnswerIDComboBox_SelectedValueChanged


            End With

        End Sub

    End Class
End Namespace
