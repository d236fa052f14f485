' Connects the save, cancel and Yes/No combo box events to BusinessLogic handlers, so it must be
' built after Fields and BusinessLogic exist.
Namespace TaxReturn_USUnemploymentBenefit.Editor

    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.USUnemploymentBenefitYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USUnemploymentBenefitYNAnswerIDComboBox_SelectedValueChanged
            End With
        End Sub

    End Class

End Namespace
