' Attaches the dialog's Save, Cancel and answer-combo events to the matching BusinessLogic
' handlers, so Fields and BusinessLogic must exist before it is constructed.
Option Explicit On
Option Infer Off

Namespace TaxReturn_USRetirement.Editor
Public Class Controller
    Public Sub New(ByVal config As Configuration)
		With config
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.USRetirementYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USRetirementYNAnswerIDComboBox_SelectedValueChanged
		End With
	End Sub
End Class
End Namespace
