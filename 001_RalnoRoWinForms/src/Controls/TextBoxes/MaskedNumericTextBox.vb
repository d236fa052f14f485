Namespace Controls.TextBoxes
	''' <summary>Numeric box: right aligned, takes digits, separators, a sign and a percent sign only.</summary>
	Public Class MaskedNumericTextBox(Of T)
		Inherits MaskedTextBox(Of T)

		Public Sub New()
			MyBase.New()
			TextAlignment = HorizontalAlignment.Right
		End Sub

		Protected Overrides Function IsAllowedChar(c As Char) As Boolean
			Dim culture = Globalization.CultureInfo.CurrentCulture.NumberFormat
			Return Char.IsControl(c) OrElse Char.IsDigit(c) OrElse c = "-"c OrElse c = "%"c OrElse
				culture.NumberDecimalSeparator.Contains(c) OrElse culture.NumberGroupSeparator.Contains(c)
		End Function

	End Class
End Namespace
