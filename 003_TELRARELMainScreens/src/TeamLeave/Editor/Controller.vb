' Connects the editor's controls to their BusinessLogic handlers, entirely in the constructor, and
' keeps no state. It reads Fields and BusinessLogic from the configuration, so it must be created
' after both exist. No handler is removed here.
Namespace TeamLeave.Editor
Public Class Controller

  Public Sub New(ByVal config As Configuration)
    With config
      ' The three buttons are wired first: delete, save and cancel clicks.
      AddHandler config.Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      AddHandler config.Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler config.Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click


      'Control Event Handlers
      AddHandler .Fields.LeaveTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LeaveTypeIDComboBox_SelectedValueChanged

      AddHandler .Fields.LeaveYearComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LeaveYearComboBox_SelectedValueChanged

      ' TextChanged fires on every edit, so this handler runs for each keystroke, not just once
      ' when the field loses focus.
      AddHandler .Fields.NoOfHoursTextBox.TextChanged, AddressOf .BusinessLogic.NoOfHoursTextBox_TextChanged

      ' Date pickers use ValueChanged, and combo boxes use SelectedValueChanged.
      AddHandler .Fields.RequestDateDatePicker.ValueChanged, AddressOf .BusinessLogic.RequestDateDatePicker_ValueChanged

      AddHandler .Fields.TeamMemberUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDComboBox_SelectedValueChanged

      AddHandler .Fields.TeamHolidayIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamHolidayIDComboBox_SelectedValueChanged

      AddHandler .Fields.FromDateDatePicker.ValueChanged, AddressOf .BusinessLogic.FromDateDatePicker_ValueChanged

      AddHandler .Fields.ToDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ToDateDatePicker_ValueChanged
    End With
  End Sub
End Class
End Namespace
