' Connects the editor's save and cancel buttons and its answer and text controls to the matching
' BusinessLogic handlers, so user actions on the screen run through BusinessLogic.
Namespace TaxReturn_OtherInfo.Editor
    Public Class Controller

#Region " Construction and Initialisation "

        ''' <summary>
        ''' Needs config.Fields and config.BusinessLogic to be built already, since both are read
        ''' here.
        ''' </summary>
        Public Sub New(config As Configuration)

            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.OtherFileYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OtherFileYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.OtherInfoTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherInfoTextTextBox_TextChanged
                AddHandler .Fields.OtherInfoYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OtherInfoYNAnswerIDComboBox_SelectedValueChanged

            End With
        End Sub

#End Region

    End Class
End Namespace
