Namespace Controls.DateTimePickers
	''' <summary>
	''' Date and time picker with an optional value: Nothing shows an empty box, Delete or Backspace
	''' clears it. Values are kept between MinValue and MaxValue; FormatString is a .NET date format.
	''' ValueChanged is raised for every change while events are not suppressed.
	''' </summary>
	Public Class DateTimePicker
		Inherits Base.BaseControl

		Public Event ValueChanged(sender As Object, e As EventArgs)
		Public Event EnterKeyPressed(sender As Object, e As KeyEventArgs)
		Public Shadows Event Validated(sender As Object, e As EventArgs)

		Private WithEvents _picker As New Picker With {.Dock = DockStyle.Fill, .Format = DateTimePickerFormat.Custom}
		Private _value As Date?
		Private _formatString As String = "dd MMM yyyy HH:mm"
		Private _isShowing As Boolean
		' True while the calendar is down.
		Private _isDroppedDown As Boolean

#Region "Public Properties"

		Public Property Value As Date?
			Get
				Return _value
			End Get
			Set(value As Date?)
				If value.HasValue Then
					value = Normalise(value.Value)
					If value.Value < MinValue Then value = MinValue
					If value.Value > MaxValue Then value = MaxValue
				End If
				If Nullable.Equals(_value, value) Then Return
				_value = value
				ShowValue()
				If IsRaisingEvents() Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
			End Set
		End Property

		Public Property MinValue As Date
			Get
				Return _picker.MinDate
			End Get
			Set(value As Date)
				_picker.MinDate = value
			End Set
		End Property

		Public Property MaxValue As Date
			Get
				Return _picker.MaxDate
			End Get
			Set(value As Date)
				_picker.MaxDate = value
			End Set
		End Property

		''' <summary>The value when the screen was loaded, for change detection.</summary>
		Public Property InitialValue As Date?

		Public Property FormatString As String
			Get
				Return _formatString
			End Get
			Set(value As String)
				_formatString = value
				ShowValue()
			End Set
		End Property

		Public Overrides Property Text As String
			Get
				Return If(_value.HasValue, _value.Value.ToString(_formatString), "")
			End Get
			Set(value As String)
				Dim parsed As Date
				Me.Value = If(Date.TryParse(value, parsed), parsed, CType(Nothing, Date?))
			End Set
		End Property

		Public ReadOnly Property HasTextChanged As Boolean
			Get
				Return Text <> _prevText
			End Get
		End Property

#End Region

#Region "Public Methods"

		Public Sub New()
			MyBase.New()
			Controls.Add(_picker)
			Height = 23
			MinValue = New Date(1753, 1, 1)
			ShowValue()
		End Sub

		Public Sub ResetPrevText()
			_prevText = Text
		End Sub

		Public Overrides Sub ApplyReadOnly()
			MyBase.ApplyReadOnly()
			_picker.Enabled = False
		End Sub

		Public Overrides Sub ApplyFullAccess()
			MyBase.ApplyFullAccess()
			_picker.Enabled = True
		End Sub

#End Region

#Region "Private Methods"

		''' <summary>The value as kept: a date picker drops the time.</summary>
		Protected Overridable Function Normalise(value As Date) As Date
			Return value
		End Function

		Private Sub ShowValue()
			_isShowing = True
			' A blank custom format shows an empty box for no value.
			_picker.CustomFormat = If(_value.HasValue, _formatString, " ")
			If _value.HasValue Then _picker.Value = _value.Value
			_isShowing = False
		End Sub

		Private Sub Picker_ValueChanged(sender As Object, e As EventArgs) Handles _picker.ValueChanged
			' A day picked from the calendar gives an empty box its value too.
			If Not _isShowing AndAlso (_value.HasValue OrElse _isDroppedDown) Then Value = _picker.Value
		End Sub

		Private Sub Picker_CloseUp(sender As Object, e As EventArgs) Handles _picker.CloseUp
			_isDroppedDown = False
			' Picking from the calendar gives an empty box its first value.
			If Not _value.HasValue Then Value = _picker.Value
		End Sub

		Private Sub Picker_KeyDown(sender As Object, e As KeyEventArgs) Handles _picker.KeyDown
			EditBox_GenericKeyDown(sender, e)
			If e.Handled Then Return
			If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
				Value = Nothing
				e.Handled = True
			ElseIf e.KeyCode = Keys.Enter AndAlso IsRaisingEvents() Then
				RaiseEvent EnterKeyPressed(Me, e)
			ElseIf Not _value.HasValue AndAlso (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse (e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9)) Then
				' Typing into an empty box starts from today, the key going to its first part.
				Value = Date.Today
				_picker.SelectFirstPart()
			End If
		End Sub

		Private Sub Picker_DropDown(sender As Object, e As EventArgs) Handles _picker.DropDown
			' Mono sizes the calendar's day rows below the line height of the picker's DejaVu Sans,
			' so the drop-down showed no day to pick; Nimbus Sans fits them.
			If _picker.CalendarFont.Name <> "Nimbus Sans" Then _picker.CalendarFont = New Font("Nimbus Sans", _picker.Font.Size)
			_isDroppedDown = True
		End Sub

		''' <summary>Mono's picker, which takes typing into a selected part only.</summary>
		Private Class Picker
			Inherits System.Windows.Forms.DateTimePicker
			' A 1 typed into the month part, which a second digit makes 10, 11 or 12.
			Private _isMonthTen As Boolean
			''' <summary>
			''' Mono's calendar sets the day picked as the value, which past MaxDate or MinDate throws
			''' and leaves the calendar open; its handler is replaced by one that holds the day at the limit.
			''' </summary>
			Public Sub New()
				Const flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
				Dim calendar = TryCast(GetType(System.Windows.Forms.DateTimePicker).GetField("month_calendar", flags)?.GetValue(Me), MonthCalendar)
				If calendar Is Nothing Then Return
				RemoveHandler calendar.DateChanged, CType([Delegate].CreateDelegate(GetType(DateRangeEventHandler), Me, GetType(System.Windows.Forms.DateTimePicker).GetMethod("MonthCalendarDateChangedHandler", flags)), DateRangeEventHandler)
				AddHandler calendar.DateChanged, AddressOf Calendar_DateChanged
			End Sub
			Private Sub Calendar_DateChanged(sender As Object, e As DateRangeEventArgs)
				Dim day = e.Start.Date.Add(Value.TimeOfDay)
				If CType(sender, Control).Visible Then Value = If(day > MaxDate, MaxDate, If(day < MinDate, MinDate, day))
			End Sub
			''' <summary>Selects the first part, as Right does when none is selected.</summary>
			Public Sub SelectFirstPart()
				OnKeyDown(New KeyEventArgs(Keys.Right))
			End Sub
			''' <summary>
			''' Mono's picker takes the month shown by name (MMM) for no part of the date: neither Up
			''' and Down nor a typed month number reach it, so both are done here.
			''' </summary>
			Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
				Dim isMonth = IsMonthNameSelected()
				If isMonth AndAlso (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) Then
					SetMonth(Value.AddMonths(If(e.KeyCode = Keys.Up, 1, -1)))
				ElseIf isMonth AndAlso e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9 Then
					Dim month = If(_isMonthTen AndAlso e.KeyCode <= Keys.D2, 10, 0) + (e.KeyCode - Keys.D0)
					If month >= 1 Then SetMonth(New Date(Value.Year, month, Math.Min(Value.Day, Date.DaysInMonth(Value.Year, month))).Add(Value.TimeOfDay))
					_isMonthTen = (month = 1)
					Return
				End If
				_isMonthTen = False
				Try
					MyBase.OnKeyDown(e)
				Catch ex As ArgumentOutOfRangeException
					' Mono's Up or Down past MaxDate or MinDate throws; the date is held at the limit.
					SetMonth(If(e.KeyCode = Keys.Down, MinDate, MaxDate))
				End Try
			End Sub
			Private Sub SetMonth(value As Date)
				If value >= MinDate AndAlso value <= MaxDate Then Me.Value = value
			End Sub
			Private Function IsMonthNameSelected() As Boolean
				Const flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
				Dim parts = TryCast(GetType(System.Windows.Forms.DateTimePicker).GetField("part_data", flags)?.GetValue(Me), Array)
				If parts Is Nothing Then Return False
				For Each part In parts
					If CBool(part.GetType.GetProperty("Selected", flags).GetValue(part)) Then Return CStr(part.GetType.GetField("value", flags).GetValue(part)) = "MMM"
				Next
				Return False
			End Function
		End Class

		Private Sub Picker_Leave(sender As Object, e As EventArgs) Handles _picker.Leave
			RaiseEvent Validated(Me, EventArgs.Empty)
		End Sub

		Protected Overrides Sub OnGotFocus(e As EventArgs)
			MyBase.OnGotFocus(e)
			_picker.Focus()
		End Sub

#End Region

	End Class
End Namespace
