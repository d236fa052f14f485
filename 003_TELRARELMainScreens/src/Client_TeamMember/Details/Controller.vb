' Connects the screen's buttons, grid and filter combo boxes to handler methods on the
' configuration's BusinessLogic. All wiring happens in the constructor, which reads Fields and
' BusinessLogic from the configuration, so both must exist first; Configuration.Initialise builds
' them in that order. Handlers are only added here, never removed.
Namespace Client_TeamMember.Details

Public Class Controller

    ''' <summary>
    ''' Expects a configuration whose Fields and BusinessLogic are already set; otherwise the first
    ''' AddHandler has no object to attach to.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config
            'Button Handlers
            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Grid_DeselectAllButton.Click, AddressOf .BusinessLogic.Grid_DeselectAllButton_Click
            AddHandler .Fields.Grid_SelectAllButton.Click, AddressOf .BusinessLogic.Grid_SelectAllButton_Click

            'Grid Handlers
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            ' Besides edits and row clicks, the grid's Leave event is also passed to business
            ' logic, so leaving the grid can trigger handling on its own.
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
            
            'Filter Button Handlers
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            'Filter Component Handlers
            AddHandler .Fields.TeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDFilterComboBox_SelectedValueChanged
            ' Enter in any of the four filter combo boxes goes to the same handler as the Filter
            ' button, so pressing Enter applies the filters just as clicking does.
            AddHandler .Fields.TeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.NewTaxContactUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NewTaxContactUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.NewTaxContactUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.NewAdminUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NewAdminUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.NewAdminUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.NewSalesPersonUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NewSalesPersonUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.NewSalesPersonUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        End With
    End Sub

End Class

End Namespace
