' Connects the editor's controls to its business logic: Click on the save and close buttons and
' SelectedValueChanged on both yes/no combo boxes are routed to handlers on the configuration's
' BusinessLogic, so Fields must have built those controls before this runs.
Namespace TaxReturn_NonUSTrust.Editor

    Public Class Controller

        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.NonUSTrustQuestionnaireYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSTrustQuestionnaireYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.NonUSTrustYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSTrustYNAnswerIDComboBox_SelectedValueChanged
            End With
        End Sub

    End Class

End Namespace
