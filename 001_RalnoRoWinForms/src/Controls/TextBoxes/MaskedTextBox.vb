Namespace Controls.TextBoxes
	''' <summary>
	''' Text box whose Value is a T (or Nothing when blank): the text is parsed as T and shown with
	''' FormatString (a .NET format such as "n2", "p1" or "dd MMM yyyy") once the box is left.
	''' TextChanged is raised for every edit while events are not suppressed.
	''' </summary>
	Public Class MaskedTextBox(Of T)
		Inherits BaseTextBox

		Public Shadows Event TextChanged(sender As Object, e As EventArgs)
		Public Shadows Event Validated(sender As Object, e As EventArgs)
		Public Event EnterKeyPressed(sender As Object, e As KeyEventArgs)

		Friend WithEvents TelerikEditBox As New Telerik.WinControls.UI.RadTextBox With {.Dock = DockStyle.Fill, .Padding = New Padding(3), .MinimumSize = New Size(10, 23)}
		Private _formatString As String
		' The type T stands for, without Nullable.
		Protected ReadOnly ValueType As Type = If(Nullable.GetUnderlyingType(GetType(T)), GetType(T))

#Region "Public Properties"

		Friend Overrides ReadOnly Property TelerikControl As Telerik.WinControls.RadControl
			Get
				Return TelerikEditBox
			End Get
		End Property

		''' <summary>The boxed T of the text, or Nothing when the text is blank or not a T.</summary>
		Public Overrides Property Value As Object
			Get
				Return Parse(TelerikEditBox.Text)
			End Get
			Set(value As Object)
				TelerikEditBox.Text = Format(value)
				' A value set in code is the new baseline, not a user change.
				ResetPrevText()
			End Set
		End Property

		Public Property MinValue As Object
		Public Property MaxValue As Object

		Public Property FormatString As String
			Get
				Return _formatString
			End Get
			Set(value As String)
				_formatString = value
			End Set
		End Property

		Public Property MaxLength As Integer
			Get
				Return TelerikEditBox.MaxLength
			End Get
			Set(value As Integer)
				TelerikEditBox.MaxLength = value
			End Set
		End Property

		Public Property TextAlignment As HorizontalAlignment
			Get
				Return TelerikEditBox.TextAlign
			End Get
			Set(value As HorizontalAlignment)
				TelerikEditBox.TextAlign = value
			End Set
		End Property

		Public ReadOnly Property HasTextChanged As Boolean
			Get
				Return TelerikEditBox.Text <> _prevText
			End Get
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

#End Region

#Region "Public Methods"

		Public Sub New()
			MyBase.New()
			TelerikEditBox.Font = Helpers.StyleHelper.GetFont(8.25, False, False)
			MinimumSize = New Size(10, 23)
			Height = 23
			Controls.Add(TelerikEditBox)
		End Sub

		Public Sub ResetPrevText()
			_prevText = TelerikEditBox.Text
		End Sub

		Public Overrides Sub ApplyFullAccess()
			MyBase.ApplyFullAccess()
			TelerikEditBox.ReadOnly = False
		End Sub

		Public Overrides Sub ApplyReadOnly()
			MyBase.ApplyReadOnly()
			TelerikEditBox.ReadOnly = True
		End Sub

#End Region

#Region "Parsing and formatting"

		''' <summary>The text as a boxed T; Nothing when blank or not readable as T.</summary>
		Protected Overridable Function Parse(text As String) As Object
			If String.IsNullOrWhiteSpace(text) Then Return Nothing
			text = text.Trim()
			If ValueType Is GetType(Date) Then
				Dim d As Date
				If Date.TryParse(text, d) Then Return d
				Return Nothing
			End If
			If ValueType Is GetType(String) Then Return text
			Dim isPercent = text.EndsWith("%")
			Dim number As Decimal
			If Not Decimal.TryParse(text.TrimEnd("%"c).Trim(), Globalization.NumberStyles.Number Or Globalization.NumberStyles.AllowCurrencySymbol, Globalization.CultureInfo.CurrentCulture, number) Then Return Nothing
			' A percent format shows 0.125 as 12.5 %, so the shown number is a hundred times the value.
			If isPercent OrElse (_formatString IsNot Nothing AndAlso _formatString.StartsWith("p", StringComparison.OrdinalIgnoreCase)) Then number /= 100D
			Try
				Return Convert.ChangeType(If(IsIntegral(), Math.Round(number), number), ValueType)
			Catch ex As OverflowException
				Return Nothing
			End Try
		End Function

		Protected Overridable Function Format(value As Object) As String
			If value Is Nothing OrElse IsDBNull(value) Then Return ""
			Dim formattable = TryCast(value, IFormattable)
			If formattable IsNot Nothing AndAlso Not String.IsNullOrEmpty(_formatString) Then
				' The value is read back from the text, so text it can't be read from ("g3" shows 1002500 as 1e+06) shows the plain number.
				Dim shown = formattable.ToString(_formatString, Globalization.CultureInfo.CurrentCulture)
				If Parse(shown) IsNot Nothing Then Return shown
			End If
			Return value.ToString
		End Function

		Private Function IsIntegral() As Boolean
			Return ValueType Is GetType(Integer) OrElse ValueType Is GetType(Long) OrElse ValueType Is GetType(Short) OrElse ValueType Is GetType(Byte)
		End Function

#End Region

#Region "Event Handlers"

		Private Sub EditBox_TextChanged(sender As Object, e As EventArgs) Handles TelerikEditBox.TextChanged
			If IsRaisingEvents() Then RaiseEvent TextChanged(Me, e)
		End Sub

		Private Sub EditBox_Leave(sender As Object, e As EventArgs) Handles TelerikEditBox.Leave
			' Leaving shows the value in its format; text that is not a T is left for the caller's
			' validation to report.
			Dim parsed = Parse(TelerikEditBox.Text)
			If parsed IsNot Nothing Then
				Dim shown = Format(parsed)
				If shown <> TelerikEditBox.Text Then TelerikEditBox.Text = shown
			End If
			RaiseEvent Validated(Me, EventArgs.Empty)
		End Sub

		Private Sub EditBox_Enter(sender As Object, e As EventArgs) Handles TelerikEditBox.Enter
			TelerikEditBox.SelectAll()
		End Sub

		Private Sub EditBox_KeyDown(sender As Object, e As KeyEventArgs) Handles TelerikEditBox.KeyDown
			EditBox_GenericKeyDown(sender, e)
			If Not e.Handled AndAlso e.KeyCode = Keys.Enter AndAlso IsRaisingEvents() Then RaiseEvent EnterKeyPressed(Me, e)
		End Sub

		Private Sub EditBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TelerikEditBox.KeyPress
			If Not IsAllowedChar(e.KeyChar) Then e.Handled = True
		End Sub

		''' <summary>Characters the box takes as typed; control characters always pass.</summary>
		Protected Overridable Function IsAllowedChar(c As Char) As Boolean
			Return True
		End Function

		Private Sub EditBox_Click(sender As Object, e As MouseEventArgs) Handles TelerikEditBox.Click
			Settings.WFSV.LogUserActivity.Invoke($"{Name} Clicked")
		End Sub

		Protected Overrides Sub OnGotFocus(e As EventArgs)
			MyBase.OnGotFocus(e)
			TelerikEditBox.Focus()
		End Sub

#End Region

	End Class
End Namespace
