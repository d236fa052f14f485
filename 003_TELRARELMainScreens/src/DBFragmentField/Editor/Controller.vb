' Attaches the dialog controls' click, text, toggle and selection events to BusinessLogic
' handlers. Configuration must have created Fields and BusinessLogic before this constructor runs,
' or the handler lookups fail.
Imports TELRAREL.Common.Attributes

Namespace DBFragmentField.Editor
Public Class Controller

    Public Sub New(ByVal config As Configuration)

        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click
            AddHandler .Fields.BusinessLogicTextTextBox.TextChanged, AddressOf config.BusinessLogic.BusinessLogicTextTextBox_TextChanged
            AddHandler .Fields.IsCompleteCheckBox.ToggleStateChanged, AddressOf config.BusinessLogic.IsCompleteCheckBox_ToggleStateChanged
            AddHandler .Fields.ScreenControlIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ScreenControlIDComboBox_SelectedValueChanged

        End With
    End Sub

End Class
End Namespace
