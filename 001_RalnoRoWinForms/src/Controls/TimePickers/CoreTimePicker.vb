' Extends the Telerik time picker so that setting Value also rewrites the displayed text, using
' the element's Format whenever one is set.
Namespace Controls.TimePickers
	Public Class CoreTimePicker
		Inherits Telerik.WinControls.UI.RadTimePicker

		Public Sub New()
			MyBase.New()
		End Sub

		Friend Shadows Property Value As DateTime?
			Get
				Return MyBase.Value
			End Get
			Set(ByVal value As DateTime?)
				MyBase.Value = value
				' Assigning Nothing clears the text.
				If value.HasValue AndAlso Not String.IsNullOrEmpty(Me.TimePickerElement.Format) Then
					Me.Text = value.Value.ToString(Me.TimePickerElement.Format)
				ElseIf value.HasValue Then
					Me.Text = value.ToString
				Else
					Me.Text = String.Empty
				End If
			End Set
		End Property
	End Class
End Namespace
