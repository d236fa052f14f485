' Wires the editor's save and cancel buttons and its two yes/no combo boxes to handlers on the
' configuration's business logic object. All wiring happens in the constructor, and the class
' keeps no state of its own.
Namespace TaxReturn_QualifiedHealthPlan.Editor

  Public Class Controller

    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        AddHandler .Fields.QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.QualifiedHealthPlanAdvancePaymentYNAnswerIDComboBox_SelectedValueChanged
        AddHandler .Fields.QualifiedHealthPlanYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.QualifiedHealthPlanYNAnswerIDComboBox_SelectedValueChanged

      End With
    End Sub

  End Class

End Namespace
