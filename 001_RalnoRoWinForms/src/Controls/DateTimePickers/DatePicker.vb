Namespace Controls.DateTimePickers
	''' <summary>Date picker: a DateTimePicker that shows and keeps dates only.</summary>
	Public Class DatePicker
		Inherits DateTimePicker

		Public Sub New()
			MyBase.New()
			FormatString = "dd MMM yyyy"
		End Sub

		Protected Overrides Function Normalise(value As Date) As Date
			Return value.Date
		End Function

	End Class
End Namespace
