Namespace Controls.TextBoxes
	''' <summary>Date and time shown in FormatString ("dd MMM yyyy HH:mm"); a display box.</summary>
	Public Class MaskedDateTimeTextBox(Of T)
		Inherits MaskedTextBox(Of T)

		Public Sub New()
			MyBase.New()
			FormatString = "dd MMM yyyy"
		End Sub

	End Class
End Namespace
