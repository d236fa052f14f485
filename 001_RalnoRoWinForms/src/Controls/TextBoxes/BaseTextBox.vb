Namespace Controls.TextBoxes
	''' <summary>
	''' Base of the text boxes: a Value that subclasses clean and type, and the read-only/full-access
	''' back colours.
	''' </summary>
	Public MustInherit Class BaseTextBox
		Inherits Base.BaseControl

		Public MustOverride Property Value As Object

		Public Overrides Sub ApplyReadOnly()
			MyBase.ApplyReadOnly()
			BackColor = ReadOnlyBackColor
		End Sub

		Public Overrides Sub ApplyFullAccess()
			MyBase.ApplyFullAccess()
			BackColor = FullAccessBackColor
		End Sub

		Public Overrides Sub ApplyDisabled()
			MyBase.ApplyDisabled()
			BackColor = ReadOnlyBackColor
		End Sub

		''' <summary>The cell padding around the inner box shows the panel's colour, not the box's.</summary>
		Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
			If Parent Is Nothing Then
				MyBase.OnPaintBackground(e)
				Return
			End If
			Using brush As New SolidBrush(Parent.BackColor)
				e.Graphics.FillRectangle(brush, ClientRectangle)
			End Using
		End Sub

	End Class
End Namespace
