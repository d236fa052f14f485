Namespace TaxAuthority.List

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Handlers are attached here and never removed, so building a second Controller for the same
    ''' Fields would run each handler twice per event.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        ' GridChanged both stores the row's validity and recomputes Save and Cancel permissions.
        AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
        AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
        ' Filter and Clear use the same handlers that KeyDown calls with Nothing arguments for
        ' Alt+F and Alt+L.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
        AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        ' On leaving the grid, an invalid new row is deleted so it does not hold the screen modal.
        AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
      End With
    End Sub
  End Class

End Namespace
