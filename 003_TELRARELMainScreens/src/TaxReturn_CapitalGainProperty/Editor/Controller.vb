' Connects the editor's save, cancel and add buttons, its grid events and its yes/no combo box to
' the matching BusinessLogic handlers.
Namespace TaxReturn_CapitalGainProperty.Editor

Public Class Controller

  ''' <summary>
  ''' config.Fields and config.BusinessLogic must already be built, which Initialise does before it
  ''' creates the Controller. Each new Controller adds one more subscription to each event.
  ''' </summary>
  Public Sub New(config As Configuration)
    With config
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.Main_AddTaxCapitalGainPropertyButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXCAPITALGAINPROPERTYBUTTON_Click
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
      AddHandler .Fields.CapitalGainPropertyYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CapitalGainPropertyYNAnswerIDComboBox_SelectedValueChanged
    End With
  End Sub

End Class
End Namespace
