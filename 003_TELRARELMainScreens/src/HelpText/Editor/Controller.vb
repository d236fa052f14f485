' Connects the editor's controls to BusinessLogic by attaching click, text-change and toggle
' handlers once, when Configuration.Initialise constructs this class. Construction needs
' config.Fields and config.BusinessLogic to exist already.
Imports RalnoRo.WinForms.Controls.Buttons.Button
Imports RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
Imports RalnoRo.WinForms.Controls.CheckBoxes.CheckBox

Namespace HelpText.Editor

    Public Class Controller

#Region "Methods - Public - Sub New/Finaliser"

        Public Sub New(config As Configuration)

            With config

                ' Button clicks go to the delete, save, cancel, caption keyword and file handlers;
                ' from 333, edits to the help text, active flag and video link also reach
                ' BusinessLogic.
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_AddDBCaptionKeywordButton.Click, AddressOf .BusinessLogic.MAIN_ADDDBCAPTIONKEYWORDBUTTON_Click
                AddHandler .Fields.Main_ViewFileRefIDButton.Click, AddressOf .BusinessLogic.Main_ViewFileRefIDButton_Click
                AddHandler .Fields.Main_SelectFileButton.Click, AddressOf .BusinessLogic.Main_SelectFileButton_Click
                AddHandler .Fields.Main_ClearFileButton.Click, AddressOf .BusinessLogic.Main_ClearFileButton_Click
                AddHandler .Fields.HelpTextTextBox.TextChanged, AddressOf .BusinessLogic.HelpTextTextBox_TextChanged
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
                AddHandler .Fields.VideoURLTextBox.TextChanged, AddressOf .BusinessLogic.VideoURLTextBox_TextChanged

            End With

        End Sub

#End Region

    End Class

End Namespace
