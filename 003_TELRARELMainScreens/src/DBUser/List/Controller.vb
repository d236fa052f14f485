Namespace DBUser.List

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Reads config.Fields and config.BusinessLogic, so both must exist before this runs. Every
    ''' handler is a BusinessLogic method, and none is removed here.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.AddDBUserButton.Click, AddressOf .BusinessLogic.ADDDBUSERBUTTON_Click
        AddHandler .Fields.DBUser_PasswordResetRequiredAllButton.Click, AddressOf .BusinessLogic.DBUser_PasswordResetRequiredAllButton_Click
        AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
        ' The grid reports button clicks and row double clicks to separate handlers.
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        ' FilterButton_Click also handles Enter in the search text box and the three filter
        ' combos, so pressing Enter there runs the same path as clicking Filter. The active-only
        ' check box has no Enter handler.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        ' Clear, collapse and expand each have one handler; only the filter handler is also
        ' reached from the Enter key.
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        ' Each filter change goes to its own handler. DataBinder.RefreshMainFilters sets
        ' WFSV.IsSuppressEvents while it assigns filter values.
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        AddHandler .Fields.UserRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UserRoleIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.FilterTeamRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterTeamRoleIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.FilterTaxAuthorityIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterTaxAuthorityIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.IsCompositeActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsCompositeActiveFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.UserRoleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterTeamRoleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterTaxAuthorityIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With
    End Sub
  End Class

End Namespace
