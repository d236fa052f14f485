Namespace DBUser_TeamMember.Details

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Every handler is attached to the Fields and BusinessLogic that hang off config, so both must
    ''' already exist. This class keeps no reference and never removes a handler.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.Main_SelectAllButton.Click, AddressOf .BusinessLogic.Main_SelectAllButton_Click
        AddHandler .Fields.Main_DeselectAllButton.Click, AddressOf .BusinessLogic.Main_DeselectAllButton_Click
        ' Grid changes, cell edits and row clicks each go to their own BusinessLogic handler.
        AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
        AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
        AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
        ' The filter, clear, collapse and expand buttons of the filter panel each have one
        ' handler.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        ' A new selection in any of the four filter combo boxes is reported to its own handler.
        AddHandler .Fields.TeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.NewLeaveApproverUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NewLeaveApproverUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.NewAlternativeLeaveApproverUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NewAlternativeLeaveApproverUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.NewCoachUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NewCoachUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
        ' Pressing Enter in any filter combo box runs the same handler as the Filter button.
        AddHandler .Fields.TeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.NewLeaveApproverUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.NewAlternativeLeaveApproverUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.NewCoachUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With
    End Sub
  End Class

End Namespace
