' Wires the editor's save and cancel buttons and its two input controls to BusinessLogic handlers
' when constructed, so Configuration must already hold Fields and BusinessLogic.
Namespace TaxReturn_FATCAAsset.Editor
    Public Class Controller

        Sub New(ByVal config As Configuration)

            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.FATCAAssetYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FATCAAssetYNAnswerIDComboBox_SelectedValueChanged
                AddHandler .Fields.FBARAssetCountryTextTextBox.TextChanged, AddressOf .BusinessLogic.FBARAssetCountryTextTextBox_TextChanged

            End With

        End Sub

    End Class
End Namespace
