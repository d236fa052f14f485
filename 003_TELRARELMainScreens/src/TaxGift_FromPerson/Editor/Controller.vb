' Connects the editor's buttons and input controls to handlers on the business logic. The
' connection is made once, when the configuration constructs this class.
Namespace TaxGift_FromPerson.Editor
Public Class Controller
#Region "Constructor"

    ''' <summary>
    ''' Reads config.Fields and config.BusinessLogic, so both must already exist. Handlers are only
    ''' added here, so building a second Controller for the same configuration would make each event
    ''' run its handler twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
            AddHandler .Fields.GiftAmtTextBox.TextChanged, AddressOf .BusinessLogic.GiftAmtTextBox_TextChanged
            AddHandler .Fields.GiftDateDatePicker.ValueChanged, AddressOf .BusinessLogic.GiftDateDatePicker_ValueChanged
            AddHandler .Fields.GiftDescTextBox.TextChanged, AddressOf .BusinessLogic.GiftDescTextBox_TextChanged
            AddHandler .Fields.GiftReasonTextTextBox.TextChanged, AddressOf .BusinessLogic.GiftReasonTextTextBox_TextChanged
            AddHandler .Fields.GiftToFromTextTextBox.TextChanged, AddressOf .BusinessLogic.GiftToFromTextTextBox_TextChanged
            AddHandler .Fields.OtherRelationshipTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherRelationshipTextTextBox_TextChanged
            AddHandler .Fields.TaxRelationshipIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxRelationshipIDComboBox_SelectedValueChanged
            AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
        End With
    End Sub

#End Region
End Class
End Namespace
