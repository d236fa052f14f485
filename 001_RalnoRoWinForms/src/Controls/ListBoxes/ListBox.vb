Namespace Controls.ListBoxes

	''' <summary>How many items can be selected at once.</summary>
	Public Enum SelectionMode
		None = 0
		One = 1
		MultiSimple = 2
		MultiExtended = 3
	End Enum

	''' <summary>
	''' A list item: Item1 is the shown text, Item2 the full path of a dropped file. IsBound is False
	''' for items dropped since the last save.
	''' </summary>
	Public Class ListBoxItem
		Inherits Tuple(Of String, String)

		Public Property IsBound As Boolean

		Public Sub New(text As String, fullPath As String, Optional isBound As Boolean = False)
			MyBase.New(text, fullPath)
			Me.IsBound = isBound
		End Sub

		Public Overrides Function ToString() As String
			Return Item1
		End Function
	End Class

	''' <summary>A list of items; files dropped on it (see ListBoxDragDropHelper) are added unbound.</summary>
	Public Class ListBox
		Inherits Base.BaseControl

		Public Shadows Event DragDrop(sender As Object, e As EventArgs)

		Friend ReadOnly ListControl As New System.Windows.Forms.ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False, .BorderStyle = BorderStyle.FixedSingle}

		Public ReadOnly Property Items As IEnumerable(Of ListBoxItem)
			Get
				Return ListControl.Items.Cast(Of ListBoxItem)()
			End Get
		End Property

		Public Property SelectionMode As SelectionMode
			Get
				Return CType(ListControl.SelectionMode, SelectionMode)
			End Get
			Set(value As SelectionMode)
				ListControl.SelectionMode = CType(value, System.Windows.Forms.SelectionMode)
			End Set
		End Property

		' The AllowDrop the screen gave; read only takes drops away and full access gives this back.
		Private _allowDrop As Boolean

		Public Overrides Property AllowDrop As Boolean
			Get
				Return ListControl.AllowDrop
			End Get
			Set(value As Boolean)
				_allowDrop = value
				ListControl.AllowDrop = value
			End Set
		End Property

		Public Sub New()
			MyBase.New()
			_isStretchy = True
			Controls.Add(ListControl)
		End Sub

		Public Sub AddItem(item As ListBoxItem)
			ListControl.Items.Add(item)
		End Sub

		''' <summary>Removes the dropped items that are not saved yet.</summary>
		Public Sub ClearUnbound()
			For Each item In Items.Where(Function(i) Not i.IsBound).ToList
				ListControl.Items.Remove(item)
			Next
		End Sub

		Friend Sub OnItemsDropped()
			If IsRaisingEvents() Then RaiseEvent DragDrop(Me, EventArgs.Empty)
		End Sub

		Public Overrides Sub ApplyReadOnly()
			MyBase.ApplyReadOnly()
			ListControl.BackColor = ReadOnlyBackColor
			ListControl.AllowDrop = False
		End Sub

		Public Overrides Sub ApplyFullAccess()
			MyBase.ApplyFullAccess()
			ListControl.BackColor = FullAccessBackColor
			ListControl.AllowDrop = _allowDrop
		End Sub

	End Class
End Namespace
