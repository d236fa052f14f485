Namespace Controls.Buttons
	''' <summary>
	''' Push button. Caption carries an &amp; mnemonic; ResetCaption restores the caption first set;
	''' Highlight gives a short visual cue and the focus before a keyboard shortcut acts.
	''' ButtonControl is the inner button, for Form.AcceptButton/CancelButton.
	''' </summary>
	Public Class Button
		Inherits Base.BaseControl

		Public Shadows Event Click(sender As Object, e As EventArgs)

		Private WithEvents _button As New System.Windows.Forms.Button With {.Dock = DockStyle.Fill, .UseMnemonic = True, .UseVisualStyleBackColor = True}
		Private _defaultCaption As String
		Private WithEvents _highlightTimer As New Timer With {.Interval = 300}
		Private _highlightBackColor As Color

#Region "Public Properties"

		Public Property Caption As String
			Get
				Return _button.Text
			End Get
			Set(value As String)
				' The first caption set is the default that ResetCaption restores.
				If _defaultCaption Is Nothing Then _defaultCaption = value
				_button.Text = value
			End Set
		End Property

		''' <summary>A data-changing action (Save, Delete, Add): disabled in modal and read-only modes.</summary>
		Public Property IsDataAction As Boolean

		Public ReadOnly Property ButtonControl As IButtonControl
			Get
				Return _button
			End Get
		End Property

#End Region

#Region "Public Methods"

		Public Sub New()
			MyBase.New()
			Controls.Add(_button)
			Height = 23
		End Sub

		Public Sub ResetCaption()
			If _defaultCaption IsNot Nothing Then _button.Text = _defaultCaption
		End Sub

		Public Sub Highlight()
			If Not _highlightTimer.Enabled Then _highlightBackColor = _button.BackColor
			_button.BackColor = SystemColors.Highlight
			_highlightTimer.Start()
			If _button.CanFocus Then _button.Focus()
		End Sub

		Public Overrides Sub ApplyReadOnly()
			' With read access a button that only opens or shows can still be pressed; one that
			' changes data cannot.
			MyBase.ApplyReadOnly()
			Enabled = Not IsDataAction
		End Sub

#End Region

#Region "Event Handlers"

		Private Sub Button_Click(sender As Object, e As EventArgs) Handles _button.Click
			Settings.WFSV.LogUserActivity.Invoke($"{Name} Clicked")
			If IsRaisingEvents() Then RaiseEvent Click(Me, e)
		End Sub

		Private Sub HighlightTimer_Tick(sender As Object, e As EventArgs) Handles _highlightTimer.Tick
			_highlightTimer.Stop()
			_button.BackColor = _highlightBackColor
			_button.UseVisualStyleBackColor = True
		End Sub

		Protected Overrides Sub OnGotFocus(e As EventArgs)
			MyBase.OnGotFocus(e)
			_button.Focus()
		End Sub

#End Region

	End Class
End Namespace
