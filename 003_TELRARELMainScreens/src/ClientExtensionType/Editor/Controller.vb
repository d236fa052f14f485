' Connects the editor's controls to their BusinessLogic handlers: clicks on the Delete, Save and
' Cancel buttons, changes to the extension date, and changes to the status and type combo box
' selections.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace ClientExtensionType.Editor
  Public Class Controller

    ''' <summary>
    ''' Configuration builds one Controller per screen, so these handlers are attached only once.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

      With config

        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        ' The field is cast to DateTimePicker to reach its ValueChanged event, and the cast throws
        ' if it is any other type.
        AddHandler DirectCast(.Fields.ExtensionDateDatePicker, DateTimePicker).ValueChanged, AddressOf .BusinessLogic.ExtensionDateDatePicker_ValueChanged
        AddHandler .Fields.ExtensionStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExtensionStatusIDComboBox_SelectedValueChanged
        AddHandler .Fields.ExtensionTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExtensionTypeIDComboBox_SelectedValueChanged

      End With

    End Sub

  End Class
End Namespace
