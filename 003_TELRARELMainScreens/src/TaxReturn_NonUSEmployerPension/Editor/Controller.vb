' Subscribes the save and cancel button clicks and the three input controls' change events to
' matching BusinessLogic handlers, so Fields and BusinessLogic must exist before construction.
Namespace TaxReturn_NonUSEmployerPension.Editor

	Public Class Controller

		#Region " Constructor "

		Public Sub New(config As Configuration)

			'Initialise the events
			With config

				' Each AddHandler adds a subscription, so a second Controller on the same fields
				' would fire each handler twice.
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.NonUSEmployerPensionContributionTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSEmployerPensionContributionTypeIDComboBox_SelectedValueChanged
				AddHandler .Fields.NonUSEmployerPensionNotesTextBox.TextChanged, AddressOf .BusinessLogic.NonUSEmployerPensionNotesTextBox_TextChanged
				AddHandler .Fields.NonUSEmployerPensionYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSEmployerPensionYNAnswerIDComboBox_SelectedValueChanged

			End With

		End Sub

		#End Region

	End Class

End Namespace
