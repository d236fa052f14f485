Namespace TaxReturn_Dependent.Editor

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Both .Fields and .BusinessLogic are read from config here, so both must already be set when
    ''' this runs. If Fields is Nothing, this throws before any handler is attached.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.Main_AddTaxDependentButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXDEPENDENTBUTTON_Click
        ' The grid gets two handlers, one for ButtonClick and one for RowDoubleClick, and each is
        ' routed to its own BusinessLogic method.
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.DependentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DependentYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.HOHContributionYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HOHContributionYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.SpouseDependentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseDependentYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        ' The Cancel button is wired to CancelButton_Click, a handler whose name lacks the Main
        ' prefix that the Save handler has.
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With
    End Sub
  End Class

End Namespace
