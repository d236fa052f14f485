Namespace TaxEmploymentStockOption_NonUS.Editor

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' AddressOf binds each handler to the BusinessLogic instance the configuration holds at this
    ''' moment.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        ' Combo boxes report SelectedValueChanged and date pickers ValueChanged, while text boxes
        ' use TextChanged, so BusinessLogic hears every keystroke in them.
        AddHandler .Fields.CompensationTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompensationTypeIDComboBox_SelectedValueChanged
        AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
        AddHandler .Fields.ExerciseDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ExerciseDateDatePicker_ValueChanged
        AddHandler .Fields.ExercisePriceTextBox.TextChanged, AddressOf .BusinessLogic.ExercisePriceTextBox_TextChanged
        AddHandler .Fields.GrantDateDatePicker.ValueChanged, AddressOf .BusinessLogic.GrantDateDatePicker_ValueChanged
        AddHandler .Fields.GrantPriceTextBox.TextChanged, AddressOf .BusinessLogic.GrantPriceTextBox_TextChanged
        AddHandler .Fields.NoOfSharesTextBox.TextChanged, AddressOf .BusinessLogic.NoOfSharesTextBox_TextChanged
        AddHandler .Fields.OtherCompensationTypeNameTextBox.TextChanged, AddressOf .BusinessLogic.OtherCompensationTypeNameTextBox_TextChanged
        AddHandler .Fields.VestDateDatePicker.ValueChanged, AddressOf .BusinessLogic.VestDateDatePicker_ValueChanged
        AddHandler .Fields.TaxEmployerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxEmployerIDComboBox_SelectedValueChanged
        ' Only the Save and Cancel clicks are wired here; no handler is ever removed, so each
        ' Controller instance adds one full set.
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With
    End Sub
  End Class

End Namespace
