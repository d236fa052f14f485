Namespace TaxReturn_NonUSTaxPaid.Editor

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' AddressOf binds to the BusinessLogic instance present at construction. Configuration never
    ''' replaces that instance, so the handlers stay valid.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.Main_AddTaxPayment_NonUSButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXPAYMENT_NONUSBUTTON_Click
        AddHandler .Fields.NonUSTaxReturnFileYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSTaxReturnFileYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.NonUSTaxReturnYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSTaxReturnYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.NonUSTaxYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSTaxYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        ' Save and Cancel both route here. The Enter key reaches Save through the AcceptButton
        ' that Configuration sets, not through a separate handler.
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With
    End Sub
  End Class

End Namespace
