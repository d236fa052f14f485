' Connects the editor's controls to BusinessLogic handlers once, when the configuration builds it.
Namespace Project_Copy.Editor
Public Class Controller

    Public Sub New(config As Configuration)

        ' Each Controller built against the same configuration adds another subscription, so a
        ' second one would make every handler run twice.
        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
            AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
            AddHandler .Fields.CopyFromTaxYearComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CopyFromTaxYearComboBox_SelectedValueChanged
            AddHandler .Fields.CopyToTaxYearComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CopyToTaxYearComboBox_SelectedValueChanged

        End With

    End Sub

End Class
End Namespace
