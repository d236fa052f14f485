' Attaches the editor's save, cancel and select-file buttons and the name and description text
' boxes to BusinessLogic handlers, so config.Fields and config.BusinessLogic must already exist
' when this constructor runs.
Namespace TemplateFile.Editor
  Public Class Controller
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.TemplateNameTextBox.TextChanged, AddressOf .BusinessLogic.TemplateNameTextBox_TextChanged
        AddHandler .Fields.TemplateDescTextBox.TextChanged, AddressOf .BusinessLogic.TemplateDescTextBox_TextChanged
        AddHandler .Fields.Main_SelectFileButton.Click, AddressOf .BusinessLogic.Main_SelectFileButton_Click
      End With
    End Sub
  End Class
End Namespace
