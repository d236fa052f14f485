' Routes the editor's save and cancel clicks, notes text changes and yes/no answer changes to
' handlers on the configuration's BusinessLogic object, so screen behaviour lives there rather
' than here.
Namespace TaxReturn_NonUSPartnership.Editor
    Public Class Controller
#Region "ScreenType Variables"
        ''' <summary>
        ''' Each construction adds these handlers again, so building a second Controller on the same
        ''' configuration would run every handler twice.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.NonUSPartnershipNotesTextBox.TextChanged, AddressOf .BusinessLogic.NonUSPartnershipNotesTextBox_TextChanged
                AddHandler .Fields.NonUSPartnershipYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSPartnershipYNAnswerIDComboBox_SelectedValueChanged
            End With
        End Sub
#End Region
    End Class
End Namespace
