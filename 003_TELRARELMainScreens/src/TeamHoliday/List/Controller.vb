Namespace TeamHoliday.List

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Every handler goes to the single BusinessLogic held by config, so config.Fields and
    ''' config.BusinessLogic must exist first. Nothing here removes handlers, so a second Controller
    ''' over the same Fields would run each handler twice.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.AddTeamHolidayButton.Click, AddressOf .BusinessLogic.ADDTEAMHOLIDAYBUTTON_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        AddHandler .Fields.HolidayYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HolidayYearFilterComboBox_SelectedValueChanged
        AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
        ' Enter in either combo box runs FilterButton_Click directly, without the Enabled check
        ' that Alt+F makes in KeyDown.
        AddHandler .Fields.HolidayYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With
    End Sub
  End Class

End Namespace
