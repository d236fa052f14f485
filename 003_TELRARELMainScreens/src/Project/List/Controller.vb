' Connects the list screen's controls to their BusinessLogic handlers, all of it in the
' constructor, and keeps no state of its own. Most filter inputs send both their change event and
' EnterKeyPressed, so pressing Enter in a filter runs the same handler as the Filter button.
' Configuration creates a single instance after Fields and BusinessLogic exist, which keeps each
' handler attached only once.
Namespace Project.List
Public Class Controller

#Region "Constructor"

    ''' <summary>
    ''' Requires config.Fields and config.BusinessLogic to be non-null. Building a second Controller
    ''' on the same configuration would attach every handler again, so each event would fire twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config

            AddHandler .Fields.AddProjectButton.Click, AddressOf .BusinessLogic.ADDPROJECTBUTTON_Click
            AddHandler .Fields.AddProject_CopyButton.Click, AddressOf .BusinessLogic.ADDPROJECT_COPYBUTTON_Click
            AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
            ' The grid raises two events: a button click inside a row and a row double-click, each
            ' with its own handler.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            ' The four filter panel buttons (Filter, Clear, Collapse and Expand) each have a
            ' dedicated handler.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
            AddHandler .Fields.TaxContactUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxContactUIDFilterComboBox_SelectedValueChanged
            ' EnterKeyPressed goes to FilterButton_Click, the same handler as the Filter button.
            ' Every filter input except HasNoParentProjectFilterCheckBox repeats this pattern.
            AddHandler .Fields.TaxContactUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.AdminUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AdminUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AdminUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The client selector reacts to TextChanged rather than SelectedValueChanged. Its
            ' separate lookup button has its own click handler.
            AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
            AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
            AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterWorkflowStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterWorkflowStatusIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FilterWorkflowStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterTaxYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterTaxYearFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FilterTaxYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.TaxAuthorityIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxAuthorityIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.TaxAuthorityIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProjectTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The checkbox has only a toggle handler; it has no Enter shortcut to run the filter.
            AddHandler .Fields.HasNoParentProjectFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNoParentProjectFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.OfficeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.OfficeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProjectComplexityIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectComplexityIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectComplexityIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.AssignedToUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssignedToUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.AssignedToUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.TeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.TeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ProjectStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectStatusIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The date pickers also handle Leave, alongside ValueChanged, so the from and to dates
            ' can respond when focus leaves the picker.
            AddHandler .Fields.CompletedDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CompletedDateFromFilterDatePicker_ValueChanged
            AddHandler .Fields.CompletedDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.CompletedDateFromFilterDatePicker_Leave
            AddHandler .Fields.CompletedDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.CompletedDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CompletedDateToFilterDatePicker_ValueChanged
            AddHandler .Fields.CompletedDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.CompletedDateToFilterDatePicker_Leave
            AddHandler .Fields.CompletedDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With

    End Sub

#End Region

End Class
End Namespace
