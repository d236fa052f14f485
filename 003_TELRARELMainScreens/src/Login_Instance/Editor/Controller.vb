' Connects the sign-in dialog's buttons and text boxes to BusinessLogic handlers when it is
' constructed, so clicks, edits and Enter presses all reach code that shares one Configuration;
' its Fields and BusinessLogic must already be set.
Namespace Login_Instance.Editor
  Public Class Controller
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.PasswordResetButton.Click, AddressOf .BusinessLogic.PasswordResetButton_Click
        ' Each edit in either box marks the screen dirty and rechecks whether password reset is
        ' enabled, which needs a user name.
        AddHandler .Fields.UserNameTextBox.TextChanged, AddressOf .BusinessLogic.UserNameTextBox_TextChanged
        AddHandler .Fields.PasswordTextBox.TextChanged, AddressOf .BusinessLogic.PasswordTextBox_TextChanged
        ' A text box keeps Enter for itself, so Enter in a box presses the save button here.
        AddHandler .Fields.UserNameTextBox.EnterKeyPressed, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.PasswordTextBox.EnterKeyPressed, AddressOf .BusinessLogic.MainSaveButton_Click
      End With
    End Sub
  End Class
End Namespace
