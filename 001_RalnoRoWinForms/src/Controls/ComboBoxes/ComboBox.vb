Namespace Controls.ComboBoxes
	''' <summary>
	''' Drop-down list bound to a DataTable by Initialize: the value member gives SelectedValue
	''' (an Integer?, Nothing when no row is selected), the display member the shown text.
	''' SelectedValueChanged is raised when the selection changes while events are not suppressed.
	''' </summary>
	Public Class ComboBox
		Inherits Base.BaseControl

		Public Event SelectedValueChanged(sender As Object, e As EventArgs)
		Public Event EnterKeyPressed(sender As Object, e As KeyEventArgs)

		Private WithEvents _comboBox As New System.Windows.Forms.ComboBox With {.Dock = DockStyle.Fill, .DropDownStyle = ComboBoxStyle.DropDownList, .IntegralHeight = False, .MaxDropDownItems = 20}
		Private _data As DataTable
		Private ReadOnly _rows As New List(Of DataRow)
		Private _valueMember As String
		Private _displayMember As String
		Private _lastValue As Integer?
		Private _isBinding As Boolean

#Region "Public Properties"

		''' <summary>The list bound by Initialize.</summary>
		Public ReadOnly Property Data As DataTable
			Get
				Return _data
			End Get
		End Property

		Public Property SelectedValue As Integer?
			Get
				Return ValueOf(SelectedDataRow)
			End Get
			Set(value As Integer?)
				Dim index As Integer = -1
				If value.HasValue Then index = _rows.FindIndex(Function(r) Nullable.Equals(ValueOf(r), value))
				_comboBox.SelectedIndex = index
				' The index may not change (same row), so the change check runs here as well.
				CheckValueChanged()
			End Set
		End Property

		''' <summary>The bound row of the selection, or Nothing.</summary>
		Public ReadOnly Property SelectedDataRow As DataRow
			Get
				Dim index = _comboBox.SelectedIndex
				If index < 0 OrElse index >= _rows.Count Then Return Nothing
				Return _rows(index)
			End Get
		End Property

		Public ReadOnly Property SelectedText As String
			Get
				Return If(SelectedDataRow Is Nothing, "", _comboBox.Text)
			End Get
		End Property

#End Region

#Region "Public Methods"

		Public Sub New()
			MyBase.New()
			Controls.Add(_comboBox)
			Height = 23
		End Sub

		''' <summary>Binds the list; the type arguments name the value and display column types.</summary>
		Public Sub Initialize(Of TValue, TDisplay)(listDataSource As DataTable, valueMember As String, displayMember As String)
			Initialize(listDataSource, valueMember, displayMember)
		End Sub

		''' <summary>
		''' Binds the list. The selection is kept when its value is still in the new list, and is
		''' cleared otherwise.
		''' </summary>
		Public Sub Initialize(listDataSource As DataTable, valueMember As String, displayMember As String)
			Dim current = SelectedValue
			_data = listDataSource
			_valueMember = valueMember
			_displayMember = displayMember
			_isBinding = True
			_rows.Clear()
			_comboBox.BeginUpdate()
			_comboBox.Items.Clear()
			If listDataSource IsNot Nothing Then
				For Each row As DataRow In listDataSource.Rows
					If row.RowState = DataRowState.Deleted Then Continue For
					_rows.Add(row)
					_comboBox.Items.Add(If(displayMember Is Nothing OrElse row.IsNull(displayMember), "", row(displayMember).ToString))
				Next
			End If
			_comboBox.EndUpdate()
			_isBinding = False
			SelectedValue = current
		End Sub

		''' <summary>Selects the first row of the list (used when it has only one).</summary>
		Public Sub SelectFirstItem()
			If _rows.Count > 0 Then
				_comboBox.SelectedIndex = 0
				CheckValueChanged()
			End If
		End Sub

		''' <summary>Empties the list and the selection.</summary>
		Public Sub Clear()
			Initialize(Nothing, _valueMember, _displayMember)
		End Sub

		Public Overrides Sub ApplyReadOnly()
			MyBase.ApplyReadOnly()
			_comboBox.Enabled = False
		End Sub

		Public Overrides Sub ApplyFullAccess()
			MyBase.ApplyFullAccess()
			_comboBox.Enabled = True
		End Sub

#End Region

#Region "Private Methods"

		Private Function ValueOf(row As DataRow) As Integer?
			If row Is Nothing OrElse _valueMember Is Nothing OrElse row.RowState = DataRowState.Detached OrElse row.RowState = DataRowState.Deleted OrElse row.IsNull(_valueMember) Then Return Nothing
			Return CInt(row(_valueMember))
		End Function

		Private Sub CheckValueChanged()
			If _isBinding Then Return
			Dim value = SelectedValue
			If Nullable.Equals(value, _lastValue) Then Return
			_lastValue = value
			If IsRaisingEvents() Then RaiseEvent SelectedValueChanged(Me, EventArgs.Empty)
		End Sub

		Private Sub ComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _comboBox.SelectedIndexChanged
			CheckValueChanged()
		End Sub

		Private Sub ComboBox_KeyDown(sender As Object, e As KeyEventArgs) Handles _comboBox.KeyDown
			EditBox_GenericKeyDown(sender, e)
			If e.Handled Then Return
			If e.KeyCode = Keys.Delete AndAlso Not IsRequired Then
				' Delete clears an optional selection.
				SelectedValue = Nothing
			ElseIf e.KeyCode = Keys.Enter AndAlso IsRaisingEvents() Then
				RaiseEvent EnterKeyPressed(Me, e)
			End If
		End Sub

		Private Sub ComboBox_Click(sender As Object, e As EventArgs) Handles _comboBox.Click
			Settings.WFSV.LogUserActivity.Invoke($"{Name} Clicked")
		End Sub

		Protected Overrides Sub OnGotFocus(e As EventArgs)
			MyBase.OnGotFocus(e)
			_comboBox.Focus()
		End Sub

#End Region

	End Class
End Namespace
