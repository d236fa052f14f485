' Wires the save button, cancel button and permission combo box to BusinessLogic handlers, so
' Configuration must build Fields and BusinessLogic first.
Namespace DBUserRoleSecurity.Editor
  Public Class Controller
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.PermissionTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PermissionTypeIDComboBox_SelectedValueChanged
      End With
    End Sub
  End Class
End Namespace
