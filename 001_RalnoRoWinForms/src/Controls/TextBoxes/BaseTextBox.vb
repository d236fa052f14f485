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

	End Class
End Namespace
