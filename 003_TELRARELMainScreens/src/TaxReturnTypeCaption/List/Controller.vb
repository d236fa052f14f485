Imports TELRAREL.Common
Imports TELRAREL.Common.Constants

Namespace TaxReturnTypeCaption.List
''' <summary>
''' All handlers are attached in the constructor and never removed, so one Controller must exist per
''' Configuration. Fields and BusinessLogic must be assigned before this constructor runs.
''' </summary>
Public Class Controller

#Region "Data Binding"
  ''' <summary>
  ''' Routes every event listed below from a control on config.Fields to a handler on
  ''' config.BusinessLogic, keeping no state of its own. Each AddressOf binds to the BusinessLogic
  ''' instance present at that moment, so replacing config.BusinessLogic afterwards does not
  ''' redirect these events. A Nothing config throws NullReferenceException at the first member
  ''' access.
  ''' </summary>
  Public Sub New(config As Configuration)
    With config
      ' The grid's ButtonClick and RowDoubleClick go to separate handlers.
      AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
      ' FilterButton_Click is also the target of every EnterKeyPressed event below, so its
      ' signature must stay compatible with both Click and EnterKeyPressed, and any change to it
      ' affects all of them.
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
      ' Each combo box is wired as a pair: SelectedValueChanged goes to a handler of its own, and
      ' EnterKeyPressed goes to the shared filter action.
      AddHandler .Fields.TaxReturnTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxReturnTypeIDFilterComboBox_SelectedValueChanged
      ' Pressing Enter in any filter combo box or the search text box runs the same handler as the
      ' Filter button.
      AddHandler .Fields.TaxReturnTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.QuestionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.QuestionIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.QuestionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      ' Same two-event pattern as the two combo boxes above.
      AddHandler .Fields.ScreenIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ScreenIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.ScreenIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      ' Check boxes have no Enter handler. Only their toggle state change is wired.
      AddHandler .Fields.IsNotMasterCaptionFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotMasterCaptionFilterCheckBox_ToggleStateChanged
      ' Like the check box above, this one has only its ToggleStateChanged handler.
      AddHandler .Fields.IsNotExtraLabelFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotExtraLabelFilterCheckBox_ToggleStateChanged
      ' The search text box reports edits through TextChanged rather than SelectedValueChanged,
      ' but otherwise follows the combo box pairing.
      AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
      AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      ' A new filter combo box needs both lines of its pair here. Without the EnterKeyPressed
      ' line, this Controller gives it no Enter-to-filter behaviour.
      AddHandler .Fields.CopyQuestionInfoStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CopyQuestionInfoStatusIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.CopyQuestionInfoStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.CCHExportQuestionInfoStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CCHExportQuestionInfoStatusIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.CCHExportQuestionInfoStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.CCHImportQuestionInfoStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CCHImportQuestionInfoStatusIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.CCHImportQuestionInfoStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
    End With
  End Sub
#End Region

End Class
End Namespace
