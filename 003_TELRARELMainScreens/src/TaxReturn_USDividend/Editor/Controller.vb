' Connects the editor's button, grid and combo-box events to their handlers in BusinessLogic, so
' user actions on the main tab reach the business tier.
Namespace TaxReturn_USDividend.Editor

  Public Class Controller

    ''' <summary>
    ''' Both config.Fields and config.BusinessLogic must already exist, as Configuration.Initialise
    ''' ensures, because this constructor reads them.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

      With config

        'MainTab
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.Main_AddTaxDividend_USButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXDIVIDEND_USBUTTON_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.USDividendForm1099AnswerTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USDividendForm1099AnswerTypeIDComboBox_SelectedValueChanged
        AddHandler .Fields.USDividendYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USDividendYNAnswerIDComboBox_SelectedValueChanged

      End With
    End Sub

  End Class

End Namespace
