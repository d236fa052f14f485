' Connects the editor's Delete, Save and Close buttons and its date, name and location controls to
' handlers on the configuration's business logic object. Each construction subscribes once, so
' building a second Controller on the same configuration would attach every handler again and each
' event would run its handler twice.
Imports RalnoRo.WinForms

Namespace TeamHoliday.Editor

  ''' <summary>
  ''' Controller for TeamHoliday Editor.
  ''' </summary>
  Public Class Controller

#Region " Construction "

    ''' <summary>
    ''' New Controller for TeamHoliday Editor.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

      With config

        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        AddHandler .Fields.HolidayDateDatePicker.ValueChanged, AddressOf .BusinessLogic.HolidayDateDatePicker_ValueChanged
        AddHandler .Fields.HolidayNameTextBox.TextChanged, AddressOf .BusinessLogic.HolidayNameTextBox_TextChanged
        AddHandler .Fields.LocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDComboBox_SelectedValueChanged

      End With

    End Sub

#End Region

  End Class

End Namespace
