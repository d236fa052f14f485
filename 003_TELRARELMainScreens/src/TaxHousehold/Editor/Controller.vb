' Connects the editor's button clicks and field change events to the matching BusinessLogic
' handlers and keeps no state of its own. The constructor reads Fields and BusinessLogic from the
' configuration, so both must exist first. The handlers are never removed, so each new Controller
' adds another subscription.
Option Explicit On
Option Infer Off
Option Strict On

Namespace TaxHousehold.Editor

	Public Class Controller

		Public Sub New(ByVal config As Configuration)

			With config

				AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.EndDateDatePicker.ValueChanged, AddressOf .BusinessLogic.EndDateDatePicker_ValueChanged
				AddHandler .Fields.FirstNameTextBox.TextChanged, AddressOf .BusinessLogic.FirstNameTextBox_TextChanged
				AddHandler .Fields.HouseholdDaysTextBox.TextChanged, AddressOf .BusinessLogic.HouseholdDaysTextBox_TextChanged
				' HouseholdDays is handled both on every text change and once the control has
				' passed validation.
				AddHandler .Fields.HouseholdDaysTextBox.Validated, AddressOf .BusinessLogic.HouseholdDaysTextBox_Validated
				AddHandler .Fields.LastNameTextBox.TextChanged, AddressOf .BusinessLogic.LastNameTextBox_TextChanged
				AddHandler .Fields.OtherRelationshipTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherRelationshipTextTextBox_TextChanged
				AddHandler .Fields.StartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.StartDateDatePicker_ValueChanged
				AddHandler .Fields.TaxRelationshipIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxRelationshipIDComboBox_SelectedValueChanged
				AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged

			End With
		End Sub

	End Class

End Namespace
