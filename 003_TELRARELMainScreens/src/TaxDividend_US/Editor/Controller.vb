' Connects the editor's button clicks, text changes and combo selection to the matching
' BusinessLogic handlers once, when it is built, and keeps no state of its own. It reads Fields
' and BusinessLogic through the configuration, so both must exist before it is built.
Namespace TaxDividend_US.Editor
Public Class Controller

    Public Sub New(config As Configuration)

        With config

            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' The two amount boxes are cast to MaskedTextBox(Of Decimal) so the handlers attach to
            ' that type's TextChanged event.
            AddHandler CType(.Fields.DividendAmtTextBox, RalnoRo.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.DividendAmtTextBox_TextChanged
            AddHandler .Fields.PayerNameTextBox.TextChanged, AddressOf .BusinessLogic.PayerNameTextBox_TextChanged
            AddHandler CType(.Fields.TaxAmtTextBox, RalnoRo.WinForms.Controls.TextBoxes.MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.TaxAmtTextBox_TextChanged
            AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged

        End With

    End Sub

End Class
End Namespace
