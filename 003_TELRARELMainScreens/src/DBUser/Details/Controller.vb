' Connects the controls of the user details screen to their handlers, so that the screen's
' behaviour lives in the business logic object while this class only does the wiring. One
' configuration object supplies both sides: its Fields member holds the tabs, buttons, grids and
' editors, and its BusinessLogic member holds the methods that react to them. All wiring happens
' once, in the constructor, so every control and the business logic object must already exist when
' a Controller is created.
Imports RalnoRo.WinForms.Components
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.CheckBoxes

Namespace DBUser.Details
    ''' <summary>
    ''' Holds no state of its own, so building it is its whole job.
    ''' </summary>
    Public Class Controller
#Region "Constructor"

        ''' <summary>
        ''' Every control used below must be non-null on config.Fields, and config.BusinessLogic
        ''' must be set, before this runs. A missing one stops the wiring partway with a
        ''' NullReferenceException, leaving the earlier handlers attached and the later ones not.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            ' Each AddressOf binds its delegate to the BusinessLogic instance present at this
            ' moment, so assigning a different BusinessLogic to config later does not move these
            ' subscriptions.
            With config

                AddHandler .Fields.Tabs.TabChanged,
                    AddressOf .BusinessLogic.TabChanged

                ' Each of the three Save buttons has a separate handler.
                AddHandler .Fields.MainSaveButton.Click,
                    AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.DBUserTeamRoleSaveButton.Click,
                    AddressOf .BusinessLogic.DBUserTeamRoleSaveButton_Click
                AddHandler .Fields.TeamLeaveAllowanceSaveButton.click,
                    AddressOf .BusinessLogic.TeamLeaveAllowanceSaveButton_Click

                ' All three Cancel buttons share one handler, so that handler receives clicks from
                ' any of them and must use the sender or the current state if it needs to tell
                ' them apart.
                AddHandler .Fields.MainCancelButton.Click,
                    AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.DBUserTeamRoleCancelButton.Click,
                   AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.TeamLeaveAllowanceCancelButton.Click,
                   AddressOf .BusinessLogic.CancelButton_Click

                ' Only one Delete button is wired.
                AddHandler .Fields.DeleteButton.Click,
                    AddressOf .BusinessLogic.DeleteButton_Click

                ' The two grids are wired with different event sets. Only this grid reports
                ' CellEditorInitialised, and only the leave allowance grid below reports
                ' RowDoubleClick. Both grids send ButtonClick, GridChanged, Leave and RowClick to
                ' handlers of their own.
                AddHandler .Fields.DBUserTeamRoleGrid.ButtonClick,
                    AddressOf .BusinessLogic.DBUserTeamRoleGrid_ButtonClick
                AddHandler .Fields.DBUserTeamRoleGrid.GridChanged,
                    AddressOf .BusinessLogic.DBUserTeamRoleGrid_GridChanged
                AddHandler .Fields.DBUserTeamRoleGrid.Leave,
                    AddressOf .BusinessLogic.DBUserTeamRoleGrid_Leave
                AddHandler .Fields.DBUserTeamRoleGrid.CellEditorInitialised,
                    AddressOf .BusinessLogic.DBUserTeamRoleGrid_CellEditorInitialised
                AddHandler .Fields.DBUserTeamRoleGrid.RowClick,
                    AddressOf .BusinessLogic.DBUserTeamRoleGrid_RowClick

                AddHandler .Fields.TeamLeaveAllowanceGrid.ButtonClick,
                    AddressOf .BusinessLogic.TeamLeaveAllowanceGrid_ButtonClick
                AddHandler .Fields.TeamLeaveAllowanceGrid.GridChanged,
                    AddressOf .BusinessLogic.TeamLeaveAllowanceGrid_GridChanged
                AddHandler .Fields.TeamLeaveAllowanceGrid.Leave,
                    AddressOf .BusinessLogic.TeamLeaveAllowanceGrid_Leave
                AddHandler .Fields.TeamLeaveAllowanceGrid.RowClick,
                    AddressOf .BusinessLogic.TeamLeaveAllowanceGrid_RowClick
                AddHandler .Fields.TeamLeaveAllowanceGrid.RowDoubleClick,
                    AddressOf .BusinessLogic.TeamLeaveAllowanceGrid_RowDoubleClick

                ' Each editor gets its own change handler, so the business logic hears about each
                ' edit as it is made. Combo boxes use SelectedValueChanged, text boxes
                ' TextChanged, date pickers ValueChanged and check boxes ToggleStateChanged.
                AddHandler .Fields.AlternativeLeaveApproverUIDComboBox.SelectedValueChanged,
                    AddressOf .BusinessLogic.AlternativeLeaveApproverUIDComboBox_SelectedValueChanged
                AddHandler .Fields.CAFNoTextBox.TextChanged,
                    AddressOf .BusinessLogic.CAFNoTextBox_TextChanged
                AddHandler .Fields.CCHReportNameTextBox.TextChanged,
                    AddressOf .BusinessLogic.CCHReportNameTextBox_TextChanged
                AddHandler .Fields.CoachUIDComboBox.SelectedValueChanged,
                    AddressOf .BusinessLogic.CoachUIDComboBox_SelectedValueChanged
                AddHandler .Fields.CPANoTextBox.TextChanged,
                    AddressOf .BusinessLogic.CPANoTextBox_TextChanged
                AddHandler .Fields.DisplayNameTextBox.TextChanged,
                    AddressOf .BusinessLogic.DisplayNameTextBox_TextChanged
                AddHandler .Fields.EmailAddressTextBox.TextChanged,
                    AddressOf .BusinessLogic.EmailAddressTextBox_TextChanged
                AddHandler .Fields.EndDateDatePicker.ValueChanged,
                    AddressOf .BusinessLogic.EndDateDatePicker_ValueChanged
                AddHandler .Fields.HasTwoFactorCheckBox.ToggleStateChanged,
                    AddressOf .BusinessLogic.HasTwoFactorCheckBox_ToggleStateChanged
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged,
                    AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
                AddHandler .Fields.IsLeaveApproverCheckBox.ToggleStateChanged,
                    AddressOf .BusinessLogic.IsLeaveApproverCheckBox_ToggleStateChanged
                AddHandler .Fields.JobTitleIDComboBox.SelectedValueChanged,
                    AddressOf .BusinessLogic.JobTitleIDComboBox_SelectedValueChanged
                AddHandler .Fields.LeaveApproverUIDComboBox.SelectedValueChanged,
                    AddressOf .BusinessLogic.LeaveApproverUIDComboBox_SelectedValueChanged
                AddHandler .Fields.LocationIDComboBox.SelectedValueChanged,
                    AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged
                AddHandler .Fields.PhoneNoTextBox.TextChanged,
                    AddressOf .BusinessLogic.PhoneNoTextBox_TextChanged
                AddHandler .Fields.PTINNoTextBox.TextChanged,
                    AddressOf .BusinessLogic.PTINNoTextBox_TextChanged
                AddHandler .Fields.StartDateDatePicker.ValueChanged,
                    AddressOf .BusinessLogic.StartDateDatePicker_ValueChanged
                AddHandler .Fields.UserGroupIDComboBox.SelectedValueChanged,
                    AddressOf .BusinessLogic.UserGroupIDComboBox_SelectedValueChanged
                AddHandler .Fields.UserInitialsTextBox.TextChanged,
                    AddressOf .BusinessLogic.UserInitialsTextBox_TextChanged
                AddHandler .Fields.UserNameTextBox.TextChanged,
                    AddressOf .BusinessLogic.UserNameTextBox_TextChanged
                AddHandler .Fields.UserRoleIDComboBox.SelectedValueChanged,
                    AddressOf .BusinessLogic.UserRoleIDComboBox_SelectedValueChanged
                AddHandler .Fields.WorkingHoursTextBox.TextChanged,
                    AddressOf .BusinessLogic.WorkingHoursTextBox_TextChanged
                ' A new field on the screen needs a line here as well as its handler in the
                ' business logic. A control left out here gets no handler from this class.
                AddHandler .Fields.WorkPatternIDComboBox.SelectedValueChanged,
                    AddressOf .BusinessLogic.WorkPatternIDComboBox_SelectedValueChanged

            End With
        End Sub

#End Region

    End Class
End Namespace
