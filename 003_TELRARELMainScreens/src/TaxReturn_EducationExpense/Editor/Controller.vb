' Attaches the Save and Cancel clicks and the combo box's value change to BusinessLogic handlers,
' so it must be built after Fields and BusinessLogic exist.
Imports TELRAREL.Main.Screens.TaxReturn_EducationExpense.Editor
Namespace TaxReturn_EducationExpense.Editor

  Public Class Controller

    Public Sub New(ByVal config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.EducationExpenseYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EducationExpenseYNAnswerIDComboBox_SelectedValueChanged
      End With
    End Sub

  End Class
End Namespace
