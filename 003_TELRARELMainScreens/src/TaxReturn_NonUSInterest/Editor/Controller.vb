' Routes the editor's button, grid and answer combo box events to the BusinessLogic handlers of
' the given configuration, all wired once in the constructor.
Namespace TaxReturn_NonUSInterest.Editor

  Public Class Controller
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.Main_AddTaxInterest_NonUSButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXINTEREST_NONUSBUTTON_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        ' The answer change is handled here, while Main_PreSave separately reads the same combo
        ' box when saving.
        AddHandler .Fields.NonUSInterestYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSInterestYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With
    End Sub
  End Class

End Namespace
