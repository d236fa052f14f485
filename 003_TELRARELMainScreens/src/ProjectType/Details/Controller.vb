' Connects the Project Type Details controls to their handlers in BusinessLogic and keeps no state
' of its own. All subscriptions are made in the constructor, which Configuration.Initialise calls
' once, after Fields and BusinessLogic exist. Both grids get the same five event subscriptions,
' and each input's change event goes to the handler of the matching name. Nothing here removes a
' handler, so the subscriptions last as long as the controls and the BusinessLogic instance.
Imports TELRAREL.Main.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons

Namespace ProjectType.Details
Public Class Controller

    ''' <summary>
    ''' The handlers are bound to the BusinessLogic instance present at construction. A later
    ''' replacement of that instance would not receive these events.
    ''' </summary>
    Sub New(config As Configuration)

        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            ' The main cancel button is routed to the general CancelButton_Click handler rather
            ' than one named after the button.
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

            ' Button clicks, grid changes, focus loss, cell-editor setup and row clicks each go to
            ' a grid-specific handler.
            AddHandler .Fields.ProjectTypeEfficiencyGrid.ButtonClick, AddressOf .BusinessLogic.ProjectTypeEfficiencyGrid_ButtonClick
            AddHandler .Fields.ProjectTypeEfficiencyGrid.GridChanged, AddressOf .BusinessLogic.ProjectTypeEfficiencyGrid_GridChanged
            AddHandler .Fields.ProjectTypeEfficiencyGrid.Leave, AddressOf .BusinessLogic.ProjectTypeEfficiencyGrid_Leave
            AddHandler .Fields.ProjectTypeEfficiencyGrid.CellEditorInitialised, AddressOf .BusinessLogic.ProjectTypeEfficiencyGrid_CellEditorInitialised
            AddHandler .Fields.ProjectTypeEfficiencyGrid.RowClick, AddressOf .BusinessLogic.ProjectTypeEfficiencyGrid_RowClick

            AddHandler .Fields.ProjectTypeExtensionTypeGrid.ButtonClick, AddressOf .BusinessLogic.ProjectTypeExtensionTypeGrid_ButtonClick
            AddHandler .Fields.ProjectTypeExtensionTypeGrid.GridChanged, AddressOf .BusinessLogic.ProjectTypeExtensionTypeGrid_GridChanged
            AddHandler .Fields.ProjectTypeExtensionTypeGrid.Leave, AddressOf .BusinessLogic.ProjectTypeExtensionTypeGrid_Leave
            AddHandler .Fields.ProjectTypeExtensionTypeGrid.CellEditorInitialised, AddressOf .BusinessLogic.ProjectTypeExtensionTypeGrid_CellEditorInitialised
            AddHandler .Fields.ProjectTypeExtensionTypeGrid.RowClick, AddressOf .BusinessLogic.ProjectTypeExtensionTypeGrid_RowClick

            ' Text boxes report TextChanged, combo boxes SelectedValueChanged and check boxes
            ' ToggleStateChanged, so every edit to a field reaches BusinessLogic.
            AddHandler .Fields.DefaultDueDayTextBox.TextChanged, AddressOf .BusinessLogic.DefaultDueDayTextBox_TextChanged
            AddHandler .Fields.DefaultDueMonthIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultDueMonthIDComboBox_SelectedValueChanged
            AddHandler .Fields.DefaultDueYearOffsetTextBox.TextChanged, AddressOf .BusinessLogic.DefaultDueYearOffsetTextBox_TextChanged
            AddHandler .Fields.DefaultFilingMethodIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultFilingMethodIDComboBox_SelectedValueChanged
            AddHandler .Fields.HasParentProjectCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasParentProjectCheckBox_ToggleStateChanged
            AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
            AddHandler .Fields.IsMultiYearCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsMultiYearCheckBox_ToggleStateChanged
            AddHandler .Fields.ProjectTypeCodeTextBox.TextChanged, AddressOf .BusinessLogic.ProjectTypeCodeTextBox_TextChanged
            AddHandler .Fields.ProjectTypeNameTextBox.TextChanged, AddressOf .BusinessLogic.ProjectTypeNameTextBox_TextChanged
            AddHandler .Fields.TaxAuthorityIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxAuthorityIDComboBox_SelectedValueChanged

        End With

    End Sub

End Class
End Namespace
