' Stand-in for Telerik UI for WinForms, which no package registry serves: only the Telerik types and
' members that the project's code calls, each built on its System.Windows.Forms counterpart.
' RadControl is a ScrollableControl; RadForm is a Form whose hidden title-bar close button turns the
' control box off; RadTextBox hosts a TextBox (placeholder text, buttons at its right);
' RadTimePicker hosts a DateTimePicker in time format; RadScrollablePanel scrolls with the native
' scroll bars of ScrollableControl; RadMessageBoxForm is a small message box.
Imports System.ComponentModel

Namespace Telerik.WinControls

	Public Enum ElementVisibility
		Visible = 0
		Hidden = 1
		Collapsed = 2
	End Enum

	''' <summary>Base of all elements: visibility, margin, padding, children and a click.</summary>
	Public Class RadElement
		Private _visibility As ElementVisibility = ElementVisibility.Visible
		Private _children As RadElementCollection

		Public Event Click As EventHandler
		Friend Event Changed As EventHandler

		Public Property Visibility As ElementVisibility
			Get
				Return _visibility
			End Get
			Set(value As ElementVisibility)
				_visibility = value
				OnChanged()
			End Set
		End Property

		Public Property Margin As Padding
		Public Property Padding As Padding

		Public ReadOnly Property Children As RadElementCollection
			Get
				If _children Is Nothing Then _children = New RadElementCollection(Me)
				Return _children
			End Get
		End Property

		Friend Sub OnChanged()
			RaiseEvent Changed(Me, EventArgs.Empty)
		End Sub

		Friend Sub PerformClick(e As MouseEventArgs)
			RaiseEvent Click(Me, e)
		End Sub
	End Class

	Public Class RadElementCollection
		Inherits ObjectModel.Collection(Of RadElement)
		Private ReadOnly _owner As RadElement

		Friend Sub New(owner As RadElement)
			_owner = owner
		End Sub

		Protected Overrides Sub InsertItem(index As Integer, item As RadElement)
			MyBase.InsertItem(index, item)
			AddHandler item.Changed, Sub(s, e) _owner.OnChanged()
			_owner.OnChanged()
		End Sub
	End Class

	Public Class RootRadElement
		Inherits RadElement
	End Class

	''' <summary>Base of the controls: a ScrollableControl with a root element and batch init.</summary>
	Public Class RadControl
		Inherits ScrollableControl
		Implements ISupportInitialize

		Private Shared ReadOnly _defaultFont As New Font("Segoe UI", 8.25F)
		Private _isFontSet, _isForeColorSet, _isBackColorSet As Boolean

		Public ReadOnly Property RootElement As New RootRadElement

		Public Sub New()
			AddHandler RootElement.Changed, Sub(s, e) Me.Padding = RootElement.Padding
		End Sub

		' Font and colours are the control's own defaults until set, not taken from the parent.

		Public Overrides Property Font As Font
			Get
				Return If(_isFontSet, MyBase.Font, _defaultFont)
			End Get
			Set(value As Font)
				_isFontSet = value IsNot Nothing
				MyBase.Font = value
			End Set
		End Property

		Public Overrides Property ForeColor As Color
			Get
				Return If(_isForeColorSet, MyBase.ForeColor, SystemColors.ControlText)
			End Get
			Set(value As Color)
				_isForeColorSet = Not value.IsEmpty
				MyBase.ForeColor = value
			End Set
		End Property

		Public Overrides Property BackColor As Color
			Get
				Return If(_isBackColorSet OrElse IsAmbientBackColor, MyBase.BackColor, SystemColors.Control)
			End Get
			Set(value As Color)
				_isBackColorSet = Not value.IsEmpty
				MyBase.BackColor = value
			End Set
		End Property

		''' <summary>True for containers that show their parent's colour until given their own.</summary>
		Protected Overridable ReadOnly Property IsAmbientBackColor As Boolean
			Get
				Return False
			End Get
		End Property

		Public Overridable Sub BeginInit() Implements ISupportInitialize.BeginInit
			SuspendLayout()
		End Sub

		Public Overridable Sub EndInit() Implements ISupportInitialize.EndInit
			ResumeLayout(True)
		End Sub
	End Class

	''' <summary>Message box window: message text, icon and the buttons of a MessageBoxButtons value.</summary>
	Public Class RadMessageBoxForm
		Inherits UI.RadForm

		Private ReadOnly _label As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(12), .TextAlign = ContentAlignment.MiddleLeft}
		Private ReadOnly _buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True, .Padding = New Padding(6)}
		Private _buttonsConfiguration As MessageBoxButtons = MessageBoxButtons.OK

		Public Sub New()
			FormBorderStyle = FormBorderStyle.FixedDialog
			StartPosition = FormStartPosition.CenterParent
			MinimizeBox = False
			MaximizeBox = False
			ShowInTaskbar = False
			ClientSize = New Size(380, 140)
			Controls.Add(_label)
			Controls.Add(_buttons)
			ButtonsConfiguration = MessageBoxButtons.OK
		End Sub

		Public Property MessageText As String
			Get
				Return _label.Text
			End Get
			Set(value As String)
				_label.Text = value
			End Set
		End Property

		Public Property ButtonsConfiguration As MessageBoxButtons
			Get
				Return _buttonsConfiguration
			End Get
			Set(value As MessageBoxButtons)
				_buttonsConfiguration = value
				_buttons.Controls.Clear()
				Dim results As DialogResult()
				Select Case value
					Case MessageBoxButtons.OKCancel : results = {DialogResult.Cancel, DialogResult.OK}
					Case MessageBoxButtons.YesNo : results = {DialogResult.No, DialogResult.Yes}
					Case MessageBoxButtons.YesNoCancel : results = {DialogResult.Cancel, DialogResult.No, DialogResult.Yes}
					Case MessageBoxButtons.RetryCancel : results = {DialogResult.Cancel, DialogResult.Retry}
					Case MessageBoxButtons.AbortRetryIgnore : results = {DialogResult.Ignore, DialogResult.Retry, DialogResult.Abort}
					Case Else : results = {DialogResult.OK}
				End Select
				For Each result In results
					Dim b As New System.Windows.Forms.Button With {.Text = result.ToString, .DialogResult = result}
					_buttons.Controls.Add(b)
					If result = DialogResult.OK OrElse result = DialogResult.Yes OrElse result = DialogResult.Retry Then AcceptButton = b
					If result = DialogResult.Cancel OrElse result = DialogResult.No Then CancelButton = b
				Next
			End Set
		End Property
	End Class

	''' <summary>Shows a RadMessageBoxForm and returns the button pressed.</summary>
	Public NotInheritable Class RadMessageBox
		''' <summary>
		''' The icon argument is ignored and no icon is shown, unlike Telerik's RadMessageBox, which
		''' displays the chosen icon beside the text.
		''' </summary>
		Public Shared Function Show(text As String, Optional caption As String = "", Optional buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional icon As MessageBoxIcon = MessageBoxIcon.None) As DialogResult
			Using box As New RadMessageBoxForm With {.Text = caption, .MessageText = text, .ButtonsConfiguration = buttons}
				Return box.ShowDialog()
			End Using
		End Function
	End Class

End Namespace

Namespace Telerik.WinControls.Primitives

	Public Class BorderPrimitive
		Inherits RadElement
		Private _width As Single = 1

		Public Property Width As Single
			Get
				Return _width
			End Get
			Set(value As Single)
				_width = value
				OnChanged()
			End Set
		End Property
	End Class

End Namespace

Namespace Telerik.WinControls.UI

	Public Enum PinnedColumnPosition
		Left = 0
		Right = 1
		None = 2
	End Enum

	''' <summary>An element that draws an image (and text) and raises Click.</summary>
	Public Class LightVisualElement
		Inherits RadElement
		Private _image As Image

		Public Property Alignment As ContentAlignment = ContentAlignment.MiddleCenter
		Public Property DrawImage As Boolean = True
		Public Property Text As String

		Public Property Image As Image
			Get
				Return _image
			End Get
			Set(value As Image)
				_image = value
				OnChanged()
			End Set
		End Property
	End Class

	Public Class StackLayoutElement
		Inherits RadElement
	End Class

#Region "Forms"

	Public Class RadImageButtonElement
		Inherits RadElement
	End Class

	Public Class RadFormTitleBarElement
		Inherits RadElement
		Public ReadOnly Property CloseButton As New RadImageButtonElement
		Public ReadOnly Property MinimizeButton As New RadImageButtonElement
		Public ReadOnly Property MaximizeButton As New RadImageButtonElement
	End Class

	Public Class RadFormElement
		Inherits RadElement
		Public ReadOnly Property TitleBar As New RadFormTitleBarElement
	End Class

	''' <summary>A Form; hiding the title bar's close button turns the control box off.</summary>
	Public Class RadForm
		Inherits Form

		Public ReadOnly Property FormElement As New RadFormElement

		Public Sub New()
			' Only the close button's visibility is watched, and hiding it removes the whole
			' control box, minimize and maximize included. In Telerik, hiding the close button
			' hides just that button, and hiding MinimizeButton or MaximizeButton hides those
			' buttons, which this stub ignores.
			AddHandler FormElement.TitleBar.CloseButton.Changed,
				Sub(s, e) Me.ControlBox = (FormElement.TitleBar.CloseButton.Visibility = ElementVisibility.Visible)
		End Sub
	End Class

#End Region

#Region "Text box"

	Public Class RadTextBoxElement
		Inherits RadElement
		Public ReadOnly Property ButtonsStack As New StackLayoutElement
	End Class

	''' <summary>
	''' A bordered box hosting a TextBox: placeholder (NullText) shown while empty and unfocused,
	''' ButtonsStack elements drawn as image buttons at its right; the editor's events surface as
	''' the box's own.
	''' </summary>
	Public Class RadTextBox
		Inherits RadControl

		Private WithEvents _editor As New TextBox With {.BorderStyle = BorderStyle.None, .Dock = DockStyle.Fill}
		Private ReadOnly _nullLabel As New System.Windows.Forms.Label With {.Dock = DockStyle.Fill, .ForeColor = SystemColors.GrayText, .BackColor = Color.Transparent, .AutoSize = False}
		Private ReadOnly _buttons As New FlowLayoutPanel With {.Dock = DockStyle.Right, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = False, .Margin = New Padding(0), .Padding = New Padding(0), .Visible = False}

		Public ReadOnly Property TextBoxElement As New RadTextBoxElement

		Public Sub New()
			SetStyle(ControlStyles.ResizeRedraw, True)
			BackColor = SystemColors.Window
			Controls.Add(_editor)
			Controls.Add(_buttons)
			_editor.Controls.Add(_nullLabel)
			AddHandler _nullLabel.Click, Sub(s, e) _editor.Focus()
			AddHandler TextBoxElement.ButtonsStack.Changed, AddressOf RebuildButtons
			' A click on the buttons strip focuses the box too, as it does anywhere on the box.
			AddHandler _buttons.MouseDown, Sub(s, e) _editor.Focus()
			Size = New Size(100, 20)
			UpdateNullText()
		End Sub

#Region "Properties"

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
		Public Overrides Property Text As String
			Get
				Return _editor.Text
			End Get
			Set(value As String)
				_editor.Text = value
			End Set
		End Property

		Public Property Multiline As Boolean
			Get
				Return _editor.Multiline
			End Get
			Set(value As Boolean)
				_editor.Multiline = value
			End Set
		End Property

		Public Property PasswordChar As Char
			Get
				Return _editor.PasswordChar
			End Get
			Set(value As Char)
				_editor.PasswordChar = value
			End Set
		End Property

		Public Property NullText As String
			Get
				Return _nullLabel.Text
			End Get
			Set(value As String)
				_nullLabel.Text = value
				UpdateNullText()
			End Set
		End Property

		Public Property TextAlign As HorizontalAlignment
			Get
				Return _editor.TextAlign
			End Get
			Set(value As HorizontalAlignment)
				_editor.TextAlign = value
			End Set
		End Property

		Public Property MaxLength As Integer
			Get
				Return _editor.MaxLength
			End Get
			Set(value As Integer)
				_editor.MaxLength = value
			End Set
		End Property

		Public Property [ReadOnly] As Boolean
			Get
				Return _editor.ReadOnly
			End Get
			Set(value As Boolean)
				_editor.ReadOnly = value
				_editor.BackColor = BackColor
			End Set
		End Property

		Public Property AcceptsReturn As Boolean
			Get
				Return _editor.AcceptsReturn
			End Get
			Set(value As Boolean)
				_editor.AcceptsReturn = value
			End Set
		End Property

		Public Property ScrollBars As ScrollBars
			Get
				Return _editor.ScrollBars
			End Get
			Set(value As ScrollBars)
				_editor.ScrollBars = value
			End Set
		End Property

		Public Property SelectionStart As Integer
			Get
				Return _editor.SelectionStart
			End Get
			Set(value As Integer)
				_editor.SelectionStart = value
			End Set
		End Property

		Public Property SelectionLength As Integer
			Get
				Return _editor.SelectionLength
			End Get
			Set(value As Integer)
				_editor.SelectionLength = value
			End Set
		End Property

		Public Overrides Property BackColor As Color
			Get
				Return MyBase.BackColor
			End Get
			Set(value As Color)
				MyBase.BackColor = value
				_editor.BackColor = value
			End Set
		End Property

		Public Overrides Property ForeColor As Color
			Get
				Return MyBase.ForeColor
			End Get
			Set(value As Color)
				MyBase.ForeColor = value
				_editor.ForeColor = value
			End Set
		End Property

		Public Overrides ReadOnly Property Focused As Boolean
			Get
				Return _editor.Focused
			End Get
		End Property

#End Region

		Public Sub SelectAll()
			_editor.SelectAll()
		End Sub

		Protected Overrides Sub OnGotFocus(e As EventArgs)
			' Focus given to the box goes on to its editor, whose GotFocus raises this event.
			If Not _editor.Focused Then _editor.Focus() Else MyBase.OnGotFocus(e)
		End Sub

		Protected Overrides Sub OnPaint(e As PaintEventArgs)
			MyBase.OnPaint(e)
			ControlPaint.DrawBorder(e.Graphics, ClientRectangle, If(_editor.Focused, SystemColors.Highlight, SystemColors.ControlDark), ButtonBorderStyle.Solid)
		End Sub

		Private Sub UpdateNullText()
			_nullLabel.Visible = _editor.Text.Length = 0 AndAlso Not _editor.Focused AndAlso Not String.IsNullOrEmpty(_nullLabel.Text)
		End Sub

		Private Sub RebuildButtons(sender As Object, e As EventArgs)
			_buttons.Controls.Clear()
			For Each element In TextBoxElement.ButtonsStack.Children
				' Hidden and Collapsed both drop the button here, whereas Telerik keeps the space
				' of a Hidden element and frees only that of a Collapsed one.
				If element.Visibility <> ElementVisibility.Visible Then Continue For
				Dim visual = TryCast(element, LightVisualElement)
				Dim button As New PictureBox With {.Size = New Size(18, 16), .SizeMode = PictureBoxSizeMode.CenterImage, .Margin = New Padding(0), .Cursor = Cursors.Hand}
				' Only the image is shown: the element's Text and Alignment are never drawn,
				' unlike Telerik's LightVisualElement, which paints its text as well.
				If visual IsNot Nothing AndAlso visual.DrawImage Then button.Image = visual.Image
				Dim target = element
				AddHandler button.MouseDown, Sub(s, me2) _editor.Focus()
				AddHandler button.MouseClick, Sub(s, me2) target.PerformClick(me2)
				_buttons.Controls.Add(button)
			Next
			_buttons.Visible = _buttons.Controls.Count > 0
		End Sub

#Region "Editor events"

		Private Sub Editor_TextChanged(sender As Object, e As EventArgs) Handles _editor.TextChanged
			UpdateNullText()
			OnTextChanged(e)
		End Sub

		Private Sub Editor_GotFocus(sender As Object, e As EventArgs) Handles _editor.GotFocus
			UpdateNullText()
			Invalidate()
			MyBase.OnGotFocus(e)
		End Sub

		Private Sub Editor_LostFocus(sender As Object, e As EventArgs) Handles _editor.LostFocus
			UpdateNullText()
			Invalidate()
			OnLostFocus(e)
		End Sub

		Private Sub Editor_MouseClick(sender As Object, e As MouseEventArgs) Handles _editor.MouseClick
			OnClick(e)
		End Sub

		Private Sub Editor_KeyDown(sender As Object, e As KeyEventArgs) Handles _editor.KeyDown
			OnKeyDown(e)
		End Sub

		Private Sub Editor_KeyPress(sender As Object, e As KeyPressEventArgs) Handles _editor.KeyPress
			OnKeyPress(e)
		End Sub

		Private Sub Editor_KeyUp(sender As Object, e As KeyEventArgs) Handles _editor.KeyUp
			OnKeyUp(e)
		End Sub

		Private Sub Editor_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles _editor.PreviewKeyDown
			OnPreviewKeyDown(e)
		End Sub

#End Region

	End Class

#End Region

#Region "Time picker"

	Public Class RadTimePickerElement
		Inherits RadElement
		Public Property Format As String = "h:mm tt"
	End Class

	''' <summary>A DateTimePicker in time format with an optional value (Nothing shows empty).</summary>
	Public Class RadTimePicker
		Inherits RadControl

		Private WithEvents _picker As New DateTimePicker With {.Dock = DockStyle.Fill, .Format = DateTimePickerFormat.Custom, .ShowUpDown = True}
		Private _value As DateTime?

		Public ReadOnly Property TimePickerElement As New RadTimePickerElement
		Public Event ValueChanged As EventHandler

		Public Sub New()
			Controls.Add(_picker)
			Size = New Size(100, 20)
			ShowValue()
		End Sub

		Public Property Value As DateTime?
			Get
				Return _value
			End Get
			Set(value As DateTime?)
				If Nullable.Equals(_value, value) Then Return
				_value = value
				ShowValue()
				RaiseEvent ValueChanged(Me, EventArgs.Empty)
			End Set
		End Property

		Public Overrides Property Text As String
			Get
				Return If(_value.HasValue, _value.Value.ToString(TimePickerElement.Format), String.Empty)
			End Get
			Set(value As String)
				Dim parsed As DateTime
				If String.IsNullOrEmpty(value) Then
					Me.Value = Nothing
				ElseIf value <> Text AndAlso DateTime.TryParse(value, parsed) Then
					Me.Value = parsed
				End If
			End Set
		End Property

		Private Sub ShowValue()
			' A blank custom format shows an empty box for no value.
			_picker.CustomFormat = If(_value.HasValue, TimePickerElement.Format, " ")
			If _value.HasValue Then _picker.Value = _value.Value
		End Sub

		Private Sub Picker_ValueChanged(sender As Object, e As EventArgs) Handles _picker.ValueChanged
			If _picker.CustomFormat <> " " Then Value = _picker.Value
		End Sub

		Private Sub Picker_KeyDown(sender As Object, e As KeyEventArgs) Handles _picker.KeyDown
			If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then Value = Nothing
			OnKeyDown(e)
		End Sub

		Private Sub Picker_Enter(sender As Object, e As EventArgs) Handles _picker.Enter
			If Not _value.HasValue Then Value = _picker.Value
		End Sub
	End Class

#End Region

#Region "Scrollable panel"

	Public Class RadScrollablePanelElement
		Inherits RadElement
		Public ReadOnly Property Border As New Primitives.BorderPrimitive
	End Class

	Public Class RadScrollBarElement
		Inherits RadElement
	End Class

	''' <summary>Mirrors the range and position of the panel's native vertical scroll bar.</summary>
	Public Class RadVScrollBar
		Inherits RadControl
		Private _value, _minimum As Integer
		Private _maximum As Integer = 100

		Public ReadOnly Property ScrollBarElement As New RadScrollBarElement

		Public Sub New()
			Width = SystemInformation.VerticalScrollBarWidth
		End Sub

		Public Property Minimum As Integer
			Get
				Return _minimum
			End Get
			Set(value As Integer)
				_minimum = value
			End Set
		End Property

		Public Property Maximum As Integer
			Get
				Return _maximum
			End Get
			Set(value As Integer)
				_maximum = value
			End Set
		End Property

		Public Property Value As Integer
			Get
				Return _value
			End Get
			Set(value As Integer)
				If value < _minimum OrElse value > _maximum Then
					Throw New ArgumentOutOfRangeException(NameOf(value), $"'{value}' is not valid for 'Value'. 'Value' must be between 'Minimum' and 'Maximum'.")
				End If
				_value = value
			End Set
		End Property
	End Class

	''' <summary>
	''' A panel that scrolls its content with the native scroll bars of ScrollableControl
	''' (AutoScroll, AutoScrollMinSize); draws a border of PanelElement.Border.Width.
	''' </summary>
	Public Class RadScrollablePanel
		Inherits RadControl

		Public ReadOnly Property PanelElement As New RadScrollablePanelElement
		Public ReadOnly Property VerticalScrollbar As New RadVScrollBar

		Public Sub New()
			AddHandler PanelElement.Border.Changed, Sub(s, e) Invalidate()
		End Sub

		Protected Overrides ReadOnly Property IsAmbientBackColor As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>Keeps VerticalScrollbar in step with the scrolled location.</summary>
		Protected Overridable Sub SynchronizeScrollbars(scrolledLocation As Point)
			VerticalScrollbar.Minimum = VerticalScroll.Minimum
			VerticalScrollbar.Maximum = Math.Max(VerticalScroll.Minimum, VerticalScroll.Maximum)
			VerticalScrollbar.Value = -scrolledLocation.Y
		End Sub

		Protected Overrides Sub OnScroll(se As ScrollEventArgs)
			MyBase.OnScroll(se)
			SynchronizeScrollbars(AutoScrollPosition)
		End Sub

		Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
			MyBase.OnLayout(levent)
			SynchronizeScrollbars(AutoScrollPosition)
		End Sub

		Protected Overrides Sub OnPaint(e As PaintEventArgs)
			MyBase.OnPaint(e)
			If PanelElement.Border.Width > 0 Then
				Dim w = CInt(Math.Ceiling(PanelElement.Border.Width))
				ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, w, ButtonBorderStyle.Solid, SystemColors.ControlDark, w, ButtonBorderStyle.Solid, SystemColors.ControlDark, w, ButtonBorderStyle.Solid, SystemColors.ControlDark, w, ButtonBorderStyle.Solid)
			End If
		End Sub
	End Class

#End Region

End Namespace
