Namespace Controls.Labels
	''' <summary>
	''' Caption of a field or a panel title. Sits at the top of its cell, one text-box high, so the
	''' caption lines up with the first line of the field beside it. TextOrientation Vertical draws
	''' the caption bottom to top (collapsed filter panel title).
	''' </summary>
	Public Class Label
		Inherits Base.BaseControl

		Private ReadOnly _label As New CaptionLabel With {.Dock = DockStyle.Fill, .AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft, .UseMnemonic = False, .BackColor = Color.Transparent}
		Private _isFilterLabel As Boolean

#Region "Public Properties"

		Public Property Caption As String
			Get
				Return _label.Text
			End Get
			Set(value As String)
				_label.Text = value
			End Set
		End Property

		Public Property TextAlignment As ContentAlignment
			Get
				Return _label.TextAlign
			End Get
			Set(value As ContentAlignment)
				_label.TextAlign = value
			End Set
		End Property

		Public Property TextOrientation As Orientation
			Get
				Return _label.TextOrientation
			End Get
			Set(value As Orientation)
				_label.TextOrientation = value
				' A vertical caption takes the height of its cell.
				Dock = If(value = Orientation.Vertical, DockStyle.Fill, DockStyle.Top)
				_label.Invalidate()
			End Set
		End Property

		''' <summary>Caption of an input in the filter panel: white text.</summary>
		Public Overrides Property IsFilterLabel As Boolean
			Get
				Return _isFilterLabel
			End Get
			Set(value As Boolean)
				_isFilterLabel = value
				If value Then ForeColor = Color.White
			End Set
		End Property

#End Region

		Public Sub New()
			MyBase.New()
			BackColor = Color.Transparent
			' Not a tab stop, also after a permission is applied.
			DefaultTabStop = False
			Dock = DockStyle.Top
			Height = 23
			Controls.Add(_label)
		End Sub

		Protected Overrides Sub OnFontChanged(e As EventArgs)
			MyBase.OnFontChanged(e)
			' A larger font (a panel title) makes the label taller, so its text is not cut off.
			Height = Math.Max(23, TextRenderer.MeasureText("Ag", Font).Height + 4)
		End Sub

		''' <summary>A WinForms label that can draw its text bottom to top.</summary>
		Private Class CaptionLabel
			Inherits System.Windows.Forms.Label

			Public Property TextOrientation As Orientation = Orientation.Horizontal

			Protected Overrides Sub OnPaint(e As PaintEventArgs)
				If TextOrientation = Orientation.Horizontal Then
					MyBase.OnPaint(e)
					Return
				End If
				Dim state = e.Graphics.Save()
				e.Graphics.TranslateTransform(0, Height)
				e.Graphics.RotateTransform(-90)
				Using brush As New SolidBrush(ForeColor)
					Dim format As New StringFormat With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center}
					e.Graphics.DrawString(Text, Font, brush, New RectangleF(0, 0, Height, Width), format)
				End Using
				e.Graphics.Restore(state)
			End Sub
		End Class

	End Class
End Namespace
