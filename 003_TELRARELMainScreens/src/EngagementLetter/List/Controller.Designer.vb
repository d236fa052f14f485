Imports System.Windows.Forms
Imports RalnoRo.WinForms.BindingClasses
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants

Namespace EngagementLetter.List

Public Class Controller

#Region " Initialise "

  Public Sub New(config As Configuration)
    With config
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

      AddHandler .Fields.CalendarYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CalendarYearFilterComboBox_SelectedValueChanged
      AddHandler .Fields.CalendarYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
      AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
      AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.TaxContactUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxContactUIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.TaxContactUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.AdminUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AdminUIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.AdminUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.FilterEngagementLetterStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterEngagementLetterStatusIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.FilterEngagementLetterStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

    End With
  End Sub

#End Region


End Class

End Namespace
