' Root
' *TELRAREL.Main
' **\Screens\Gen
' ***\TaxReturn_USProperty
' ****\TaxReturn_USProperty.Editor
' *****\Controller.vb
Option Explicit On
Option Strict On
Option Infer Off

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Main.Components.ExplorerBar

Namespace TaxReturn_USProperty.Editor
''' <summary>
''' Connects this screen's buttons and input controls to their handlers on the configuration's
''' BusinessLogic; it keeps no state of its own, and all its work happens in the constructor.
''' </summary>
Public Class Controller

	''' <summary>
	''' config.Fields and config.BusinessLogic must already be set, as Configuration.Initialise
	''' ensures. The handlers bind to that one BusinessLogic instance. Building a second Controller
	''' on the same configuration attaches every handler again, so each event would run twice.
	''' </summary>
	Public Sub New(ByVal config as Configuration)

		With config
#Region " Assign Events to Controls- duplicate for each control "
			AddHandler .Fields.MainSaveButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.MainSaveButton_Click)
			' The cancel button shares the generic CancelButton_Click handler rather than a
			' per-field one.
			AddHandler .Fields.MainCancelButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.CancelButton_Click)

			' The single free-text box reacts to every text change, while the five combo boxes
			' below react to SelectedValueChanged.
			AddHandler .Fields.USPropertyEnergySavingTextTextBox.TextChanged,
				New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox.TextChangedEventHandler(AddressOf .BusinessLogic.USPropertyEnergySavingTextTextBox_TextChanged)
			AddHandler .Fields.USPropertyEnergySavingYNAnswerIDComboBox.SelectedValueChanged,
				New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox.SelectedValueChangedEventHandler(AddressOf .BusinessLogic.USPropertyEnergySavingYNAnswerIDComboBox_SelectedValueChanged)
			AddHandler .Fields.USPropertyFTBYNAnswerIDComboBox.SelectedValueChanged,
				New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox.SelectedValueChangedEventHandler(AddressOf .BusinessLogic.USPropertyFTBYNAnswerIDComboBox_SelectedValueChanged)
			AddHandler .Fields.USPropertyPurchaseMonthComboBox.SelectedValueChanged,
				New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox.SelectedValueChangedEventHandler(AddressOf .BusinessLogic.USPropertyPurchaseMonthComboBox_SelectedValueChanged)
			AddHandler .Fields.USPropertyPurchaseYearComboBox.SelectedValueChanged,
				New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox.SelectedValueChangedEventHandler(AddressOf .BusinessLogic.USPropertyPurchaseYearComboBox_SelectedValueChanged)
			AddHandler .Fields.USPropertyYNAnswerIDComboBox.SelectedValueChanged,
				New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox.SelectedValueChangedEventHandler(AddressOf .BusinessLogic.USPropertyYNAnswerIDComboBox_SelectedValueChanged)
#End Region	' Assign Events to Controls
		End With

	End Sub

End Class
end namespace
