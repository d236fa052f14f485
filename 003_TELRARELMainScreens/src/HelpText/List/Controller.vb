' Wires the grid, filter-button and filter-control events to BusinessLogic handlers when
' Configuration.Initialise creates it; Fields and BusinessLogic must already exist.
Imports RalnoRo.WinForms.Interfaces

Namespace HelpText.List
  Public Class Controller

    Public Sub New(ByVal config As Configuration)
      With config
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        AddHandler .Fields.ScreenIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ScreenIDFilterComboBox_SelectedValueChanged
        ' Pressing Enter in the screen-ID combo applies the filters directly, without the Enabled
        ' check that Alt+F makes.
        AddHandler .Fields.ScreenIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.HasHelpTextFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasHelpTextFilterCheckBox_ToggleStateChanged

      End With
    End Sub
  End Class

End Namespace
