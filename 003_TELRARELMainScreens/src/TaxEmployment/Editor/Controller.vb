Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace TaxEmployment.Editor
''' <summary>
''' Holds no state of its own; it only connects editor controls to handlers on the configuration's
''' BusinessLogic object, so all reactions to user input live in those handlers.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Fields and BusinessLogic must already exist. Initialise builds the Controller after them. No
    ''' handler is removed here.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        ' Each construction adds one more subscription per event, so building a second Controller
        ' over the same configuration makes every handler run twice.
        With config
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            ' CType throws InvalidCastException unless the field really is a MaskedTextBox(Of
            ' Decimal).
            AddHandler CType(.Fields.IncomeAmtTextBox,MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.IncomeAmtTextBox_TextChanged
            ' Subscribed without a cast, unlike the two amount boxes, so any control type that
            ' exposes TextChanged works here.
            AddHandler .Fields.OtherIncomeTypeNameTextBox.TextChanged, AddressOf .BusinessLogic.OtherIncomeTypeNameTextBox_TextChanged
            AddHandler CType(.Fields.TaxAmtTextBox,MaskedTextBox(Of Decimal)).TextChanged, AddressOf .BusinessLogic.TaxAmtTextBox_TextChanged
            ' The four combo boxes report changes through SelectedValueChanged, so their handlers
            ' react to a change of selected value rather than to text edits.
            AddHandler .Fields.TaxEmployerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxEmployerIDComboBox_SelectedValueChanged
            AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
            AddHandler .Fields.IncomeTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IncomeTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.TaxPeriodIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxPeriodIDComboBox_SelectedValueChanged
        End With
    End Sub

End Class
End Namespace
