Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Events

Namespace TaxReturn_USSelfEmploymentExpense.Editor
Public Class Controller

  ''' <summary>
  ''' Handlers go to BusinessLogic methods. Fields and BusinessLogic must already exist when this
  ''' constructor runs.
  ''' </summary>
  Sub New(config As Configuration)
    With config
      '++ Buttons
      ' (Main)
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      '++ Buttons
      '** We are putting these handlers here for easy identification of the Event
      ' (Main)
      AddHandler .Fields.Main_AddTaxSelfEmploymentExpense_USButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXSELFEMPLOYMENTEXPENSE_USBUTTON_Click

      '++ Grid Events
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

      '++ ComboBox - Scope 
      AddHandler .Fields.Main_TaxSelfEmploymentIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Main_TaxSelfEmploymentIDFilterComboBox_SelectedValueChanged

    End With
  End Sub

End Class
End Namespace
