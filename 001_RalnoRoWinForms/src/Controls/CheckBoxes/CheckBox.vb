Namespace Controls.CheckBoxes
	''' <summary>
	''' Check box without a caption of its own (the Label beside it names it). Setting IsChecked to
	''' Nothing clears it. ToggleStateChanged is raised for every change while events are not
	''' suppressed.
	''' </summary>
	Public Class CheckBox
		Inherits Base.BaseControl

		Public Event ToggleStateChanged(sender As Object, e As EventArgs)

		Private WithEvents _checkBox As New System.Windows.Forms.CheckBox With {.Dock = DockStyle.Fill, .AutoSize = False, .CheckAlign = ContentAlignment.MiddleLeft}

		Public Property IsChecked As Boolean?
			Get
				Return _checkBox.Checked
			End Get
			Set(value As Boolean?)
				_checkBox.Checked = value.GetValueOrDefault()
			End Set
		End Property

		Public Sub New()
			MyBase.New()
			Controls.Add(_checkBox)
			Height = 23
		End Sub

		Public Overrides Sub ApplyReadOnly()
			' A read-only check box keeps its look but ignores clicks.
			MyBase.ApplyReadOnly()
			_checkBox.AutoCheck = False
		End Sub

		Public Overrides Sub ApplyFullAccess()
			MyBase.ApplyFullAccess()
			_checkBox.AutoCheck = True
		End Sub

		Private Sub CheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles _checkBox.CheckedChanged
			If IsRaisingEvents() Then RaiseEvent ToggleStateChanged(Me, e)
		End Sub

		Private Sub CheckBox_Click(sender As Object, e As EventArgs) Handles _checkBox.Click
			Settings.WFSV.LogUserActivity.Invoke($"{Name} Clicked")
		End Sub

		Protected Overrides Sub OnGotFocus(e As EventArgs)
			MyBase.OnGotFocus(e)
			_checkBox.Focus()
		End Sub

	End Class
End Namespace
