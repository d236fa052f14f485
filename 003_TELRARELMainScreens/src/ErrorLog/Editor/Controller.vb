' Wires the Cancel button click to BusinessLogic; no other event is attached here.
Namespace ErrorLog.Editor
	Public Class Controller

		Public Sub New(ByVal config As Configuration)
			With config
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			End With
		End Sub

	End Class
End Namespace
