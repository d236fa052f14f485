' Connects the timesheet editor's buttons and input controls to handlers on the screen's business
' logic object, so user actions flow from the controls into that logic. The constructor reads both
' Fields and BusinessLogic from the configuration, so both must already exist when it runs;
' Initialise ensures this by creating them before the Controller.
Namespace Timesheet.Editor

    Public Class Controller

        ''' <summary>
        ''' Each AddHandler adds a subscription without removing earlier ones, so building a second
        ''' Controller for the same configuration would run every handler twice per event.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
                AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
                AddHandler .Fields.CostCentreIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CostCentreIDComboBox_SelectedValueChanged
                AddHandler .Fields.TeamMemberUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDComboBox_SelectedValueChanged
                AddHandler .Fields.TimesheetDateDatePicker.ValueChanged, AddressOf .BusinessLogic.TimesheetDateDatePicker_ValueChanged
                AddHandler .Fields.TimesheetHoursTextBox.TextChanged, AddressOf .BusinessLogic.TimesheetHoursTextBox_TextChanged
                AddHandler .Fields.TimesheetSubTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TimesheetSubTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.TimesheetTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TimesheetTypeIDComboBox_SelectedValueChanged
                AddHandler .Fields.ProjectIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectIDComboBox_SelectedValueChanged
            End With
        End Sub

    End Class

End Namespace
