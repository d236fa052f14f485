Namespace Controls.Separators
	''' <summary>A horizontal rule across its cell, drawn through the middle.</summary>
	Public Class Separator
		Inherits Base.BaseControl

		Public Sub New()
			MyBase.New()
			' Not a tab stop, also after a permission is applied.
			DefaultTabStop = False
			Height = 10
			SetStyle(ControlStyles.ResizeRedraw, True)
		End Sub

		Protected Overrides Sub OnPaint(e As PaintEventArgs)
			MyBase.OnPaint(e)
			Dim y = Padding.Top + (Height - Padding.Vertical) \ 2
			e.Graphics.DrawLine(SystemPens.ControlDark, Padding.Left, y, Width - Padding.Right - 1, y)
			e.Graphics.DrawLine(SystemPens.ControlLightLight, Padding.Left, y + 1, Width - Padding.Right - 1, y + 1)
		End Sub

	End Class
End Namespace
