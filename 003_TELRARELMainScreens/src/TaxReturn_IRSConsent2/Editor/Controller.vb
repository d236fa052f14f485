' Connects the editor's controls to their handlers. Clicks on the save and close buttons, text
' changes in the two name boxes and selection changes in the consent combo all go to methods on
' the configuration's BusinessLogic object. The controls are read through config.Fields, so they
' must already exist when this constructor runs.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Controls.Labels
Imports TELRAREL.Main.Screens.TaxReturn_IRSConsent2.Editor
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Events

Namespace TaxReturn_IRSConsent2.Editor
Public Class Controller

	Public Sub New(config As Configuration)
		With config
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click


			' No handler is attached to IRSConsent2DateTimeTextBox; Fields marks it view-only,
			' while these three inputs are marked Edit.
			AddHandler .Fields.IRSConsent2FirstNameTextBox.TextChanged, AddressOf .BusinessLogic.IRSConsent2FirstNameTextBox_TextChanged
			AddHandler .Fields.IRSConsent2LastNameTextBox.TextChanged, AddressOf .BusinessLogic.IRSConsent2LastNameTextBox_TextChanged
			AddHandler .Fields.IRSConsent2YNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IRSConsent2YNAnswerIDComboBox_SelectedValueChanged

		End With
	End Sub
End Class
End Namespace
