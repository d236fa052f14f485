' Connects the editor's add button, grid button and row double-click events, yes/no combo box
' change, and Save and Cancel clicks to handlers on the configuration's BusinessLogic.
Namespace TaxReturn_Household.Editor

  Public Class Controller
    Public Sub New(config As Configuration)
      With config
        ' Each handler is bound to the BusinessLogic instance present now, so replacing
        ' config.BusinessLogic later leaves these events calling the old one.
        AddHandler .Fields.Main_AddTaxHouseholdButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXHOUSEHOLDBUTTON_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.HouseholdYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HouseholdYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With
    End Sub
  End Class

End Namespace
