Namespace RemoteServer.Editor
  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Reads config.Fields and config.BusinessLogic straight away, so both must already be set when
    ''' this constructor runs, or the first AddHandler throws. Nothing in this class detaches the
    ''' handlers, so they stay attached for as long as these control instances exist.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.AdminNameTextBox.TextChanged, AddressOf .BusinessLogic.AdminNameTextBox_TextChanged
        AddHandler .Fields.DisplayNameTextBox.TextChanged, AddressOf .BusinessLogic.DisplayNameTextBox_TextChanged
        AddHandler .Fields.EmailSignatureTextBox.TextChanged, AddressOf .BusinessLogic.EmailSignatureTextBox_TextChanged
        ' The check box reports its changes through ToggleStateChanged rather than TextChanged.
        ' Every text box here sends TextChanged to a handler named after that box.
        AddHandler .Fields.IsSecureCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSecureCheckBox_ToggleStateChanged
        AddHandler .Fields.LoginPasswordTextBox.TextChanged, AddressOf .BusinessLogic.LoginPasswordTextBox_TextChanged
        AddHandler .Fields.PortTextBox.TextChanged, AddressOf .BusinessLogic.PortTextBox_TextChanged
        AddHandler .Fields.RootFolderTextBox.TextChanged, AddressOf .BusinessLogic.RootFolderTextBox_TextChanged
        AddHandler .Fields.ServerNameTextBox.TextChanged, AddressOf .BusinessLogic.ServerNameTextBox_TextChanged
        ' The combo box is watched through SelectedValueChanged, because SelectedValue is what
        ' DataBinder.Main_Save sends as the server type.
        AddHandler .Fields.ServerTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServerTypeIDComboBox_SelectedValueChanged
        AddHandler .Fields.UNCFolderTextBox.TextChanged, AddressOf .BusinessLogic.UNCFolderTextBox_TextChanged
        AddHandler .Fields.UserNameTextBox.TextChanged, AddressOf .BusinessLogic.UserNameTextBox_TextChanged
      End With
    End Sub
  End Class
End Namespace
