' Wraps a Telerik edit box as a form text control, passing appearance, length and read-only
' settings through to it and re-raising its text, leave and key events as the control's own
' shadowed events. Reading Value strips characters outside U+0020–U+00FF from single-line text and
' trims it, while ResetPrevText takes a snapshot of the text that HasValueChanged and
' HasTextChanged compare against. A separate _hasChanged flag gates EnterKeyPressed, so Enter only
' raises it after an edit unless IsFilter is set. Password mode adds a clickable image that
' switches masking on and off.
Namespace Controls.TextBoxes
	Partial Public Class NonMaskedTextBox
		Implements Interfaces.IManualResize

#Region "Public Properties"


		Public Shadows Event TextChanged(sender As Object, e As System.EventArgs)
		Public Shadows Event Validated(sender As Object, e As System.EventArgs)
		Public Event EnterKeyPressed(sender As Object, e As KeyEventArgs)
		''' <summary>
		''' Set by each inner TextChanged and cleared on GotFocus and when Enter raises
		''' EnterKeyPressed; it is independent of the _prevText snapshot.
		''' </summary>
		Protected _hasChanged As Boolean
		Private _isPassword As Boolean = False

		Friend Overrides ReadOnly Property TelerikControl As Telerik.WinControls.RadControl
			Get
				Return TelerikEditBox
			End Get
		End Property

		Public Property IsPassword() As Boolean
			Get
				Return _isPassword
			End Get
			Set(value As Boolean)
				_isPassword = value
				' Only True changes anything here; assigning False leaves the current PasswordChar
				' and toggle image as they are.
				If _isPassword = True Then
					TelerikEditBox.PasswordChar = "*"c
					' The toggle element is created and its Click handler attached only once, so
					' setting True again does not stack images or handlers.
					If _passwordToggleImage Is Nothing Then
						_passwordToggleImage = New Telerik.WinControls.UI.LightVisualElement With {
							.Alignment = ContentAlignment.MiddleRight,
							.DrawImage = True
						}
						TelerikEditBox.TextBoxElement.ButtonsStack.Children.Add(_passwordToggleImage)
						AddHandler _passwordToggleImage.Click, AddressOf PasswordVisibleToggle_Click
					End If
					_passwordToggleImage.Image = My.Resources.RevealPassword
				End If
			End Set
		End Property

		Public Shadows Property Name() As String
			Get
				Return TelerikEditBox.Name
			End Get
			Set(value As String)
				TelerikEditBox.Name = value
			End Set
		End Property

		Public Overrides Property BackColor As Color
			Get
				Return TelerikEditBox.BackColor
			End Get
			Set(value As Color)
				TelerikEditBox.BackColor = value
			End Set
		End Property

		Public Overrides Property ForeColor As Color
			Get
				Return TelerikEditBox.ForeColor
			End Get
			Set(value As Color)
				TelerikEditBox.ForeColor = value
			End Set
		End Property

		Public Property MaxLength() As Integer
			Get
				Return TelerikEditBox.MaxLength
			End Get
			Set(value As Integer)
				TelerikEditBox.MaxLength = value
			End Set
		End Property


		Public Overrides Property Font() As Drawing.Font
			Get
				Return TelerikEditBox.Font
			End Get
			Set(value As Drawing.Font)
				TelerikEditBox.Font = value
			End Set
		End Property

		Public Overrides Property Value() As Object
			Get
				' Blank text comes back as Nothing rather than an empty string, because
				' CleanContents maps whitespace-only strings to Nothing.
				Return CleanContents(TelerikEditBox.Text)
			End Get

			Set(ByVal value As Object)
				If Not String.IsNullOrWhiteSpace(value) Then
					TelerikEditBox.Text = value.ToString
				Else
					TelerikEditBox.Text = ""
				End If
				' Makes the assigned text the baseline, so HasValueChanged reads False right after
				' a programmatic set.
				ResetPrevText()
			End Set
		End Property

		Public Property PlaceholderText() As Object
			Get
				Return TelerikEditBox.NullText
			End Get
			Set(value As Object)
				If value IsNot Nothing Then
					TelerikEditBox.NullText = value.ToString
				Else
					TelerikEditBox.NullText = ""
				End If
			End Set
		End Property

		''' <summary>
		''' Compares the live text with the _prevText snapshot; HasTextChanged below uses the same
		''' test.
		''' </summary>
		Public ReadOnly Property HasValueChanged As Boolean
			Get
				If TelerikEditBox.Text <> _prevText Then
					Return True
				Else
					Return False
				End If
			End Get
		End Property

		Public Property IsMultiLine() As Boolean
			Get
				Return TelerikEditBox.Multiline
			End Get
			Set(value As Boolean)
				TelerikEditBox.Multiline = value
				' AcceptsReturn is turned on whichever value is assigned.
				TelerikEditBox.AcceptsReturn = True
				_isStretchy = value
				If value Then
					' Multi-line mode uses a bottom padding of 6, and single-line mode uses 3;
					' this padding feeds the height clamp in EditBox_Resized.
					Padding = New Windows.Forms.Padding(Padding.Left, Padding.Top, Padding.Right, 6)
				Else
					Padding = New Windows.Forms.Padding(Padding.Left, Padding.Top, Padding.Right, 3)
				End If
			End Set
		End Property

		Public Property TextAlignment As Object
			Get
				Return TelerikEditBox.TextAlign
			End Get
			Set(value As Object)
				TelerikEditBox.TextAlign = value
			End Set
		End Property

		Public ReadOnly Property HasTextChanged() As Boolean
			Get
				If TelerikEditBox.Text <> _prevText Then
					Return True
				Else
					Return False
				End If
			End Get
		End Property
#End Region

#Region "Public Methods"

		Public Sub New()
			MyBase.New()
			InitializeComponent()
			' Runs after InitializeComponent, so this font replaces any font the designer set.
			TelerikEditBox.Font = Helpers.StyleHelper.GetFont(8.25, False, False)
		End Sub

		Public Sub ResetPrevText()
			_prevText = TelerikEditBox.Text
		End Sub

		Private Sub TelerikEditBox_Click(sender As Object, e As MouseEventArgs) Handles TelerikEditBox.Click
			Settings.WFSV.LogUserActivity.Invoke($"{Name} Clicked")
		End Sub

		Private Sub EditBox_TextChanged(sender As Object, e As System.EventArgs) Handles TelerikEditBox.TextChanged
			' The event is re-raised with Me as the sender and is skipped while global suppression
			' is on, but _hasChanged is still set either way.
			If Not Settings.WFSV.IsSuppressEvents Then RaiseEvent TextChanged(Me, e)
			_hasChanged = True
		End Sub

		Private Sub EditBox_GotFocus(sender As Object, e As System.EventArgs) Handles TelerikEditBox.GotFocus
			' Gaining focus clears the flag, so pressing Enter without editing raises no
			' EnterKeyPressed unless IsFilter is set.
			_hasChanged = False
		End Sub

		Protected Sub EditBox_Enter(sender As Object, e As System.EventArgs) Handles TelerikEditBox.Enter
			ResetSelection()
		End Sub

		Protected Sub EditBox_Leave(sender As Object, e As System.EventArgs) Handles TelerikEditBox.Leave
			RaiseEvent Validated(sender, Nothing)
			ResetSelection()
		End Sub

		Private _isPasswordVisible As Boolean = False
		Private _passwordToggleImage As Telerik.WinControls.UI.LightVisualElement
		Friend Sub PasswordVisibleToggle_Click(ByVal sender As Object, e As MouseEventArgs)
			_isPasswordVisible = Not _isPasswordVisible
			If Not _isPasswordVisible Then
				TelerikEditBox.PasswordChar = "*"c
				_passwordToggleImage.Image = My.Resources.RevealPassword
			Else
				' A null character turns masking off, so the text shows in plain form.
				TelerikEditBox.PasswordChar = Convert.ToChar(0)
				If Not _passwordToggleImage Is Nothing Then _passwordToggleImage.Image = My.Resources.HidePassword
			End If
		End Sub

		Friend Sub Resized() Implements Interfaces.IManualResize.Resized
			' Each call shrinks the inner box by one pixel, and repeated calls add up.
			TelerikEditBox.Height -= 1
		End Sub

		Friend Sub EditBox_Resized(sender As Object, e As System.EventArgs) Handles TelerikEditBox.Resize
			' Multi-line only: the height is clamped so the control plus its padding fits inside
			' the parent's inner height. For example, with a parent height of 100, parent vertical
			' padding of 10 and own vertical padding of 9, any Height of 81 or more becomes 81.
			If IsMultiLine = True AndAlso Parent IsNot Nothing Then
				If Height + Padding.Vertical >= Parent.Height - Parent.Padding.Vertical Then
					If Parent.Height - (Parent.Padding.Vertical + Padding.Vertical) > 0 Then
						Height = Parent.Height - (Parent.Padding.Vertical + Padding.Vertical)
					End If
				End If
			End If
		End Sub

		Protected Function CleanContents(ByVal text As Object) As Object
			Dim result As Object = Nothing
			' Matches runs of control characters (including tabs and line breaks) and anything
			' above U+00FF. For example, " ab" & vbTab & "c " becomes "abc" after the replace and
			' Trim.
			Dim pattern As String = "[^\u0020-\u00FF]+"
			If text.GetType Is GetType(String) Then
				If String.IsNullOrWhiteSpace(text) Then
					result = Nothing
				Else
					If Me.IsMultiLine = False Then
						result = Trim(System.Text.RegularExpressions.Regex.Replace(text, pattern, ""))
					Else
						result = text
					End If
				End If
			Else
				result = text
			End If

			Return result

		End Function

		Protected Overrides Sub EditBox_GenericKeyDown(sender As Object, e As KeyEventArgs) Handles TelerikEditBox.KeyDown
			MyBase.EditBox_GenericKeyDown(sender, e)
			' Works only after base handling leaves Enter unhandled. In single-line mode the text
			' is selected, so the next keystroke replaces it.
			If Not e.Handled AndAlso e.KeyCode = Keys.Enter Then
				If Settings.WFSV.IsSuppressEvents Then Exit Sub
				If IsFilter OrElse _hasChanged Then
					_hasChanged = False
					If Not IsMultiLine Then
						TelerikEditBox.SelectAll()
					End If
					RaiseEvent EnterKeyPressed(Me, e)
				End If
			End If
		End Sub

		Protected Sub EditBox_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles TelerikEditBox.PreviewKeyDown
			If e.KeyCode = Keys.Enter Then
				' Marking Enter as an input key lets it reach this control's KeyDown handling
				' instead of being processed as a dialog key.
				e.IsInputKey = True
			End If
			If e.KeyCode = Keys.Tab OrElse e.KeyCode = Keys.Enter Then
				RaiseEvent Validated(sender, Nothing)
			End If
		End Sub

		Public Sub ResetSelection()
			' This runs on both Enter and Leave: multi-line mode puts the caret at the end with
			' nothing selected, and single-line mode selects everything.
			If IsMultiLine Then
				TelerikEditBox.SelectionStart = TelerikEditBox.Text.Length
				TelerikEditBox.SelectionLength = 0
			Else
				TelerikEditBox.SelectAll()
			End If
		End Sub

		Public Overrides Sub ApplyFullAccess()
			MyBase.ApplyFullAccess()
			' The inner box's ReadOnly flag mirrors the access level after base handling.
			TelerikEditBox.ReadOnly = False
		End Sub

		Public Overrides Sub ApplyReadOnly()
			MyBase.ApplyReadOnly()
			TelerikEditBox.ReadOnly = True
		End Sub


#End Region

	End Class

End Namespace
