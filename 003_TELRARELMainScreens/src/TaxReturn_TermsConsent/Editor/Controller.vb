' Connects the Save and Cancel button clicks and the answer combo box's value change to their
' BusinessLogic handlers. It must be built after Fields and BusinessLogic, because its constructor
' reads both.
Option Explicit On
Option Infer Off
Option Strict On

Namespace TaxReturn_TermsConsent.Editor

	Public Class Controller

#Region "Constructor"

		Public Sub New(config As Configuration)

			'Declare Shortcuts
			With config
				'Add Event Controller To The Controls
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.TermsConsentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TermsConsentYNAnswerIDComboBox_SelectedValueChanged
			End With

		End Sub

#End Region

	End Class

End Namespace
