' Connects the save and close buttons and both yes/no combo boxes to handlers on the
' configuration's business logic object. Building a second Controller on the same controls would
' attach every handler twice.
Namespace TaxReturn_BFR.Editor
  Public Class Controller

    Public Sub New(ByVal config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        'Binder events
        AddHandler .Fields.BFRYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BFRYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.SpouseBFRYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseBFRYNAnswerIDComboBox_SelectedValueChanged

      End With
    End Sub

  End Class
End Namespace
