Namespace Controls.Grids
	''' <summary>
	''' Data grid of a screen. Its columns are the Shared GridColumn properties of the Grid_Columns
	''' type passed in, in declaration order, built by Initialise. RefreshGrid binds a DataTable;
	''' rows whose COLUMN_ISDELETED is True are struck through (the screen toggles the flag and
	''' saves the delete). User edits set COLUMN_HASCHANGED and IsDirty; rows whose
	''' COLUMN_ERRORFLAG is True are tinted and show a red mark in COLUMN_ERRORBUTTON. Events are
	''' raised only while events are not suppressed.
	''' </summary>
	Public Class Grid
		Inherits Base.BaseControl

#Region "Constants"

		Public Const COLUMN_ISVALID As String = "COLUMN_ISVALID"
		Public Const COLUMN_HASCHANGED As String = "COLUMN_HASCHANGED"
		Public Const COLUMN_ISDELETED As String = "COLUMN_ISDELETED"
		Public Const COLUMN_ERRORFLAG As String = "COLUMN_ERRORFLAG"
		Public Const COLUMN_ERRORBUTTON As String = "COLUMN_ERRORBUTTON"
		Public Const COLUMN_ERRORTEXT As String = "COLUMN_ERRORTEXT"
		Private Const COLUMN_SORTORDER As String = "SORTORDER"

#End Region

#Region "Events"

		Public Event ButtonClick(sender As Object, buttonName As String, row As GridRow)
		Public Event RowClick(sender As Object, column As GridColumn, row As GridRow)
		Public Event RowDoubleClick(sender As Object, row As GridRow)
		Public Event GridChanged(sender As Object, row As GridRow)
		Public Event CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
		Public Event CellValueChanged(sender As Object, column As GridColumn, row As GridRow)
		Public Event AddedRow(sender As Object, row As GridRow)

#End Region

#Region "Fields"

		Private WithEvents _view As New View With {
			.Dock = DockStyle.Fill,
			.AutoGenerateColumns = False,
			.AllowUserToAddRows = False,
			.AllowUserToDeleteRows = False,
			.AllowUserToResizeRows = False,
			.RowHeadersVisible = False,
			.SelectionMode = DataGridViewSelectionMode.FullRowSelect,
			.MultiSelect = False,
			.BackgroundColor = SystemColors.Window,
			.BorderStyle = BorderStyle.FixedSingle,
			.EditMode = DataGridViewEditMode.EditOnEnter,
			.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize}
		Private ReadOnly _summary As New System.Windows.Forms.Label With {.Dock = DockStyle.Bottom, .Height = 20, .Visible = False, .TextAlign = ContentAlignment.MiddleRight, .Padding = New Padding(0, 0, 6, 0)}
		Private ReadOnly _columnsType As Type
		Private ReadOnly _columns As New List(Of GridColumn)
		' A list edited in its cells (isEditable): each of its data columns takes typing, also where its double-click opens the row.
		Private ReadOnly _isEditable As Boolean
		Private _data As DataTable
		Private _isInitialised As Boolean
		' True while the grid itself writes rows or binds, so no events are raised.
		Private _isBinding As Boolean
		Private _gridAccess As GridAccess = GridAccess.Full
		Private _isInsertable As Boolean
		Private _useDisabledCellColor As Boolean
		' True while a handler of a grid event runs, so the values it writes raise no events.
		Private _isRaising As Boolean
		' Rows added through the new-row line since the last RefreshGrid.
		Private ReadOnly _addedRows As New HashSet(Of DataRow)
		' True from entering the new-row line until its data row is added.
		Private _isAddingRow As Boolean
		' The row added from the new-row line until something is typed into it, and IsDirty before it.
		Private _untouchedRow As DataRow
		Private _wasDirty As Boolean
		' The value of the cell being edited when its edit began.
		Private _editStartValue As Object

#End Region

#Region "Constructor"

		Shared Sub New()
			Application.AddMessageFilter(New WheelFilter)
		End Sub

		''' <summary>
		''' Positional parameters as the screens pass them; the trailing Optional parameters take the
		''' other names two screens give in named arguments.
		''' </summary>
		Public Sub New(name As String,
					   columns As Type,
					   Optional keyColumnName As String = Nothing,
					   Optional defaultControlType As Security.PermissionType = Nothing,
					   Optional allowUpdate As Boolean = False,
					   Optional allowDelete As Boolean = False,
					   Optional allowInsert As Boolean = False,
					   Optional allowFilter As Boolean = False,
					   Optional useGroupBy As Boolean = False,
					   Optional autoFetchNewDataRowOnceAvailable As Boolean = False,
					   Optional securityGroup As String = Nothing,
					   Optional isEditable As Boolean = False,
					   Optional filter As Object = Nothing,
					   Optional sort As Object = Nothing,
					   Optional groupBy As Object = Nothing,
					   Optional showSummary As Boolean = False,
					   Optional isEditorGrid As Boolean = False,
					   Optional defaultSortColumnName As String = Nothing,
					   Optional defaultGroupingEnabled As Boolean = False,
					   Optional autoRefresh As Boolean = False,
					   Optional defaultScreen As String = Nothing,
					   Optional summaryFooter As Boolean = False,
					   Optional editPermissionGroup As String = Nothing)
			MyBase.New()
			Me.Name = name
			_columnsType = columns
			Me.KeyColumnName = If(keyColumnName, defaultSortColumnName)
			ControlPermissions.DesignPermissionType = defaultControlType
			ControlPermissions.SecurityGroup = If(securityGroup, editPermissionGroup)
			_isEditable = isEditable
			_isStretchy = True
			' A binding context of its own lets the grid bind before it is placed on a form.
			_view.BindingContext = New BindingContext()
			_view.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True
			Controls.Add(_view)
			Controls.Add(_summary)
		End Sub

#End Region

#Region "Public Properties"

		''' <summary>The data column of the row key.</summary>
		Public ReadOnly Property KeyColumnName As String

		''' <summary>The bound table (deleted-marked rows included).</summary>
		Public ReadOnly Property Data As DataTable
			Get
				Return _data
			End Get
		End Property

		''' <summary>Rows that failed to save, merged into the next refresh by the screen.</summary>
		Public Property ErrorData As DataTable
		''' <summary>The grid has unsaved edits or must reload.</summary>
		Public Property IsDirty As Boolean
		Public Property ErrorCount As Integer
		Public Property SuccessCount As Integer
		Public Property SaveErrorMessage As String
		Public Property DisabledCellColor As Color = SystemColors.Control

		Public ReadOnly Property IsInitialised As Boolean
			Get
				Return _isInitialised
			End Get
		End Property

		Public ReadOnly Property HasError As Boolean
			Get
				Return ErrorCount > 0
			End Get
		End Property

		Public ReadOnly Property IsSuccess As Boolean
			Get
				Return ErrorCount = 0
			End Get
		End Property

		Public ReadOnly Property IsPartialSuccess As Boolean
			Get
				Return ErrorCount > 0 AndAlso SuccessCount > 0
			End Get
		End Property

		''' <summary>Shows the new-row line while the grid's cells take typing (a row added in a grid a screen has locked was saved blank).</summary>
		Public Property IsInsertable As Boolean
			Get
				Return _isInsertable
			End Get
			Set(value As Boolean)
				_isInsertable = value
				_view.AllowUserToAddRows = value AndAlso _gridAccess = GridAccess.Full
			End Set
		End Property

		''' <summary>The current row (Nothing when none); validate True commits a pending edit first.</summary>
		Public ReadOnly Property CurrentRow(Optional validate As Boolean = False) As GridRow
			Get
				If validate AndAlso _view.IsCurrentCellInEditMode Then _view.EndEdit()
				If _view.CurrentRow Is Nothing Then Return Nothing
				Return New GridRow(Me, _view.CurrentRow)
			End Get
		End Property

#End Region

#Region "Public Methods"

		''' <summary>Builds the columns from the Grid_Columns type (once).</summary>
		Public Sub Initialise()
			If _isInitialised Then Return
			_isInitialised = True
			If _columnsType IsNot Nothing Then
				Dim properties = _columnsType.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).
					Where(Function(p) p.PropertyType Is GetType(GridColumn) AndAlso p.GetIndexParameters.Length = 0).
					OrderBy(Function(p) p.MetadataToken)
				For Each prop In properties
					Dim column = CType(prop.GetValue(Nothing), GridColumn)
					If column IsNot Nothing AndAlso Not _columns.Contains(column) Then _columns.Add(column)
				Next
			End If
			' Left-pinned columns come first and stay in view; right-pinned ones go last, and after
			' them the columns never shown. They are added in that order, as Mono's DataGridView
			' scrolls by column index and counts hidden columns: a hidden column before shown ones
			' kept the right-hand columns (All Projects' ">>") out of reach.
			Dim ordered = _columns.OrderBy(Function(c) If(IsNeverShown(c), 3, If(c.PinnedPosition = Telerik.WinControls.UI.PinnedColumnPosition.Left, 0, If(c.PinnedPosition = Telerik.WinControls.UI.PinnedColumnPosition.Right, 2, 1)))).ToList
			For Each column In ordered
				_view.Columns.Add(CreateViewColumn(column))
				AddHandler column.AccessChanged, AddressOf Column_AccessChanged
				column.ControlPermissions.Parent = ControlPermissions
			Next
			For i = 0 To ordered.Count - 1
				_view.Columns(ordered(i).ColumnName).DisplayIndex = i
			Next
			For Each column In ordered.Where(Function(c) c.PinnedPosition = Telerik.WinControls.UI.PinnedColumnPosition.Left)
				_view.Columns(column.ColumnName).Frozen = True
			Next
			' The columns show their permissions (and later changes of the grid's) from now on.
			ControlPermissions.ApplyPermissionType()
		End Sub

		''' <summary>Binds data, keeping the current row (or the row of selectKey) selected.</summary>
		Public Sub RefreshGrid(data As DataTable, Optional selectKey As Object = Nothing)
			Initialise()
			Dim key = If(selectKey, CurrentRow?.Value(KeyGridColumn))
			_isBinding = True
			Try
				_data = data
				For Each viewColumn As DataGridViewColumn In _view.Columns
					viewColumn.DataPropertyName = If(data IsNot Nothing AndAlso data.Columns.Contains(viewColumn.Name), viewColumn.Name, "")
				Next
				If data Is Nothing Then
					_view.DataSource = Nothing
				Else
					Dim view As New DataView(data)
					If data.Columns.Contains(COLUMN_SORTORDER) Then view.Sort = $"[{COLUMN_SORTORDER}]"
					_view.DataSource = view
				End If
				If key IsNot Nothing Then SelectRowByKey(key)
			Finally
				_isBinding = False
			End Try
			_addedRows.Clear()
			_untouchedRow = Nothing
			UpdateSummary()
			UpdateColumns()
			SettleCurrentCell()
		End Sub

		''' <summary>Unbinds and empties the grid.</summary>
		Public Sub Clear()
			_isBinding = True
			Try
				_view.DataSource = Nothing
				_data = Nothing
			Finally
				_isBinding = False
			End Try
			UpdateSummary()
		End Sub

		Public Sub ResetCounts()
			ErrorCount = 0
			SuccessCount = 0
		End Sub

		''' <summary>
		''' Removes the current row from the grid and from Data (a row never saved; a saved row is
		''' deleted by setting its COLUMN_ISDELETED). CurrentRow then moves to a neighbour.
		''' </summary>
		Public Sub DeleteCurrentRow()
			Dim row = CurrentRow(True)
			If row Is Nothing OrElse row.IsNewRow Then Return
			EndCurrentEdit()
			Dim dataRow = row.DataRow
			If dataRow Is Nothing Then Return
			_addedRows.Remove(dataRow)
			dataRow.Table.Rows.Remove(dataRow)
			IsDirty = True
			UpdateSummary()
		End Sub

		Friend Function IsUserAdded(row As DataRow) As Boolean
			Return row IsNot Nothing AndAlso _addedRows.Contains(row)
		End Function

		Public Sub RepaintCurrentRow()
			If _view.CurrentRow IsNot Nothing Then _view.InvalidateRow(_view.CurrentRow.Index)
		End Sub

		''' <summary>Selects the row whose key is keyValue.</summary>
		Public Sub SelectRow(keyValue As Integer)
			SelectRowByKey(keyValue)
		End Sub

		''' <summary>The list of a combo column.</summary>
		Public Sub SetComboData(column As GridColumn, data As DataTable)
			Initialise()
			Dim combo = TryCast(_view.Columns(column.ColumnName), DataGridViewComboBoxColumn)
			If combo Is Nothing Then Return
			combo.DataSource = Nothing
			combo.ValueMember = column.ValueMember
			combo.DisplayMember = column.DisplayMember
			combo.DataSource = data
		End Sub

		''' <summary>Gives the open combo editor another list (Nothing empties it).</summary>
		Public Sub RebindCombo(data As DataTable)
			Dim editor = TryCast(_view.EditingControl, DataGridViewComboBoxEditingControl)
			If editor Is Nothing Then Return
			Dim column = TryCast(_view.Columns(_view.CurrentCell.ColumnIndex), DataGridViewComboBoxColumn)
			editor.DataSource = Nothing
			editor.ValueMember = column?.ValueMember
			editor.DisplayMember = column?.DisplayMember
			editor.DataSource = data
		End Sub

		''' <summary>With True, cells that cannot be edited take DisabledCellColor.</summary>
		Public Sub SetRowStateSource(useDisabledCellColor As Boolean)
			_useDisabledCellColor = useDisabledCellColor
			_view.Invalidate()
		End Sub

		''' <summary>Moves the current row up by swapping SORTORDER with the row above.</summary>
		Public Sub SortUp()
			MoveCurrentRow(-1)
		End Sub

		Public Sub SortDown()
			MoveCurrentRow(1)
		End Sub

		Public Overrides Sub ApplyHidden()
			MyBase.ApplyHidden()
			SetGridAccess(GridAccess.Hidden)
		End Sub

		Public Overrides Sub ApplyDisabled()
			MyBase.ApplyDisabled()
			' A disabled grid still scrolls, selects and takes a double-click (the screens' RowDoubleClick
			' opens a row whose edit button is disabled or Modal); its cells and buttons are off.
			Enabled = True
			SetGridAccess(GridAccess.Disabled)
		End Sub

		Public Overrides Sub ApplyReadOnly()
			MyBase.ApplyReadOnly()
			SetGridAccess(GridAccess.ReadOnly)
		End Sub

		Public Overrides Sub ApplyFullAccess()
			MyBase.ApplyFullAccess()
			SetGridAccess(GridAccess.Full)
		End Sub

#End Region

#Region "Columns"

		Protected Overrides Function CreateControlPermissions() As Security.ControlPermissions
			Return New GridControlPermissions(Me)
		End Function

		''' <summary>A grid's permissions, which set a permission on all its columns at once.</summary>
		Private Class GridControlPermissions
			Inherits Security.ControlPermissions
			Private ReadOnly _grid As Grid

			Public Sub New(grid As Grid)
				MyBase.New(grid)
				_grid = grid
			End Sub

			Public Overrides Sub SetControlPermissionTypeForAllColumns(permissionType As Security.PermissionType)
				_grid.Initialise()
				For Each column In _grid._columns
					column.ControlPermissions.RuntimePermissionType = permissionType
				Next
			End Sub
		End Class

		Private ReadOnly Property KeyGridColumn As GridColumn
			Get
				Return If(_columns.FirstOrDefault(Function(c) String.Equals(c.ColumnName, KeyColumnName, StringComparison.OrdinalIgnoreCase)), New GridColumn(If(KeyColumnName, "")))
			End Get
		End Property

		Private Function CreateViewColumn(column As GridColumn) As DataGridViewColumn
			Dim viewColumn As DataGridViewColumn
			Select Case column.ColumnType
				Case ColumnType.CheckBox
					viewColumn = New DataGridViewCheckBoxColumn
				Case ColumnType.ComboBox
					viewColumn = New DataGridViewComboBoxColumn With {.CellTemplate = New ComboCell, .ValueMember = column.ValueMember, .DisplayMember = column.DisplayMember, .DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing, .FlatStyle = FlatStyle.Flat}
				Case ColumnType.Button, ColumnType.DropDownButton
					viewColumn = New DataGridViewButtonColumn With {.Text = If(column.ColumnType = ColumnType.DropDownButton AndAlso String.IsNullOrEmpty(column.Caption), "...", column.Caption), .UseColumnTextForButtonValue = True}
				Case Else
					Dim textColumn As New DataGridViewTextBoxColumn With {.CellTemplate = New TextCell}
					If column.MaxLength.HasValue AndAlso column.MaxLength.Value > 0 Then textColumn.MaxInputLength = column.MaxLength.Value
					viewColumn = textColumn
			End Select
			viewColumn.Name = column.ColumnName
			viewColumn.Tag = column
			viewColumn.SortMode = DataGridViewColumnSortMode.NotSortable
			Dim isButton = column.ColumnType = ColumnType.Button OrElse column.ColumnType = ColumnType.DropDownButton
			viewColumn.HeaderText = If(isButton OrElse column.Caption Is Nothing, "", column.Caption.Replace(vbNewLine, vbLf))
			If column.HeaderGroup IsNot Nothing Then viewColumn.ToolTipText = column.HeaderGroup
			viewColumn.DefaultCellStyle.Alignment = ToCellAlignment(column.HorizontalContentAlignment)
			If column.HeaderAlignment.HasValue Then viewColumn.HeaderCell.Style.Alignment = ToCellAlignment(column.HeaderAlignment.Value)
			If Not String.IsNullOrEmpty(column.Format) Then viewColumn.DefaultCellStyle.Format = column.Format
			If column.WrapText Then viewColumn.DefaultCellStyle.WrapMode = DataGridViewTriState.True
			If column.ColumnType = ColumnType.Separator Then
				viewColumn.Width = If(column.Width, 6)
				viewColumn.Resizable = DataGridViewTriState.False
				viewColumn.DefaultCellStyle.BackColor = SystemColors.Control
				viewColumn.DefaultCellStyle.SelectionBackColor = SystemColors.Control
			ElseIf column.Width.HasValue Then
				viewColumn.Width = column.Width.Value
			Else
				viewColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
				viewColumn.MinimumWidth = 60
			End If
			Return viewColumn
		End Function

		Private Shared Function ToCellAlignment(alignment As ContentAlignment) As DataGridViewContentAlignment
			' The two enums share their values.
			Return CType(CInt(alignment), DataGridViewContentAlignment)
		End Function

		Private Sub SetGridAccess(access As GridAccess)
			_gridAccess = access
			IsInsertable = _isInsertable
			' The columns' own permissions are applied with the grid's.
			For Each column In _columns
				column.ControlPermissions.ApplyPermissionType()
				For Each item In column.DropDownButtonMenuItems
					item.ControlPermissions.ApplyPermissionType()
				Next
			Next
			UpdateColumns()
		End Sub

		Private Sub Column_AccessChanged(column As GridColumn)
			UpdateColumn(column)
		End Sub

		Private Sub UpdateColumns()
			For Each column In _columns
				UpdateColumn(column)
			Next
		End Sub

		''' <summary>Shows the column's and the grid's permission on the column.</summary>
		Private Sub UpdateColumn(column As GridColumn)
			If Not _view.Columns.Contains(column.ColumnName) Then Return
			Dim viewColumn = _view.Columns(column.ColumnName)
			Select Case column.ColumnName
				Case COLUMN_ISVALID, COLUMN_HASCHANGED, COLUMN_ISDELETED, COLUMN_ERRORFLAG, COLUMN_ERRORTEXT
					' The grid's own state of each row, not data to show.
					viewColumn.Visible = False
				Case COLUMN_ERRORBUTTON
					' The red mark shows while a row has an error.
					viewColumn.Visible = column.Access <> GridAccess.Hidden AndAlso HasErrorRow()
				Case Else
					' A data column with no caption (a key) is carried, not shown.
					viewColumn.Visible = column.Access <> GridAccess.Hidden AndAlso column.ColumnType <> ColumnType.Hidden AndAlso
						(column.Caption IsNot Nothing OrElse column.ColumnType = ColumnType.Button OrElse column.ColumnType = ColumnType.DropDownButton OrElse column.ColumnType = ColumnType.Separator)
			End Select
			viewColumn.ReadOnly = Not IsEditable(column)
			viewColumn.DefaultCellStyle.ForeColor = If(column.Access = GridAccess.Disabled, SystemColors.GrayText, Color.Empty)
		End Sub

		''' <summary>The grid's state columns and the data columns it carries without showing.</summary>
		Private Function IsNeverShown(column As GridColumn) As Boolean
			Select Case column.ColumnName
				Case COLUMN_ISVALID, COLUMN_HASCHANGED, COLUMN_ISDELETED, COLUMN_ERRORFLAG, COLUMN_ERRORTEXT
					Return True
			End Select
			Return column.ColumnType = ColumnType.Hidden OrElse (column.Caption Is Nothing AndAlso column.ColumnName <> COLUMN_ERRORBUTTON AndAlso
				column.ColumnType <> ColumnType.Button AndAlso column.ColumnType <> ColumnType.DropDownButton AndAlso column.ColumnType <> ColumnType.Separator)
		End Function

		Private Function HasErrorRow() As Boolean
			If _data Is Nothing OrElse Not _data.Columns.Contains(COLUMN_ERRORFLAG) Then Return False
			Return _data.Rows.Cast(Of DataRow).Any(Function(r) r.RowState <> DataRowState.Deleted AndAlso Not r.IsNull(COLUMN_ERRORFLAG) AndAlso CBool(r(COLUMN_ERRORFLAG)))
		End Function

		Private Function IsEditable(column As GridColumn) As Boolean
			Select Case column.ColumnType
				Case ColumnType.Text, ColumnType.Numeric, ColumnType.CheckBox, ColumnType.ComboBox
					' A column takes typing where its and the grid's permissions give full access. In a
					' grid whose double-click opens the row (a double-click column, or a screen handling
					' RowDoubleClick) only the columns of a grid or column declared editable do, so the
					' double-click reaches the row; a column designed read-only stays so, though its
					' grid's later permission lifts its design for showing.
					If Not (column.IsEditable OrElse _isEditable) Then
						If RowDoubleClickEvent IsNot Nothing OrElse _columns.Any(Function(c) c.IsDoubleClickColumn) Then Return False
						Dim design = column.ControlPermissions.DesignPermissionType
						If design <> Security.PermissionType.None AndAlso design < Security.PermissionType.Enabled Then Return False
					End If
					Return _gridAccess = GridAccess.Full AndAlso column.Access = GridAccess.Full
				Case Else
					Return False
			End Select
		End Function

		''' <summary>
		''' A button acts with full access, or with read access when it changes no data; a rule
		''' column set to False turns it off for the row.
		''' </summary>
		Private Function IsButtonActive(column As GridColumn, isDataAction As Boolean, access As GridAccess, ruleColumn As GridColumn, viewRow As DataGridViewRow) As Boolean
			If _gridAccess = GridAccess.Disabled OrElse _gridAccess = GridAccess.Hidden Then Return False
			If access = GridAccess.Hidden OrElse access = GridAccess.Disabled Then Return False
			If (access = GridAccess.ReadOnly OrElse _gridAccess = GridAccess.ReadOnly) AndAlso isDataAction Then Return False
			If ruleColumn IsNot Nothing Then
				Dim rule = New GridRow(Me, viewRow).Value(ruleColumn)
				If rule Is Nothing OrElse Not CBool(rule) Then Return False
			End If
			Return True
		End Function

#End Region

#Region "Rows"

		Private Sub SelectRowByKey(key As Object)
			Dim keyColumn = KeyGridColumn
			For Each viewRow As DataGridViewRow In _view.Rows
				Dim value = New GridRow(Me, viewRow).Value(keyColumn)
				If value IsNot Nothing AndAlso value.Equals(Convert.ChangeType(key, value.GetType)) Then
					Dim cell = viewRow.Cells.Cast(Of DataGridViewCell).FirstOrDefault(Function(c) c.Visible)
					If cell IsNot Nothing Then _view.CurrentCell = cell
					Return
				End If
			Next
		End Sub

		''' <summary>
		''' After a bind: Mono's view opens the editor of its new current cell before the row's values
		''' arrive, so that editor is closed unsaved (else leaving it writes its stale text into the row
		''' and marks the grid changed); a hidden column (the grid's state) is never the current cell.
		''' </summary>
		Private Sub SettleCurrentCell()
			Dim cell = _view.CurrentCell
			If cell Is Nothing OrElse cell.RowIndex = _view.NewRowIndex Then Return
			If _view.IsCurrentCellInEditMode Then _view.CancelEdit()
			If Not cell.Visible Then _view.CurrentCell = _view.Rows(cell.RowIndex).Cells.Cast(Of DataGridViewCell).FirstOrDefault(Function(c) c.Visible)
		End Sub

		''' <summary>Commits the current row's pending edit, so that filter and sort see it.</summary>
		Private Sub EndCurrentEdit()
			If _view.DataSource IsNot Nothing Then CType(_view.BindingContext(_view.DataSource), CurrencyManager).EndCurrentEdit()
		End Sub

		Private Sub MoveCurrentRow(offset As Integer)
			If _view.CurrentRow Is Nothing OrElse _data Is Nothing OrElse Not _data.Columns.Contains(COLUMN_SORTORDER) Then Return
			Dim index = _view.CurrentRow.Index
			Dim otherIndex = index + offset
			If otherIndex < 0 OrElse otherIndex >= _view.Rows.Count OrElse _view.Rows(otherIndex).IsNewRow Then Return
			EndCurrentEdit()
			Dim row = New GridRow(Me, _view.Rows(index)).DataRow
			Dim other = New GridRow(Me, _view.Rows(otherIndex)).DataRow
			Dim key = New GridRow(Me, _view.Rows(index)).Value(KeyGridColumn)
			_isBinding = True
			Try
				Dim order = row(COLUMN_SORTORDER)
				row(COLUMN_SORTORDER) = other(COLUMN_SORTORDER)
				other(COLUMN_SORTORDER) = order
				For Each changed In {row, other}
					If changed.Table.Columns.Contains(COLUMN_HASCHANGED) Then changed(COLUMN_HASCHANGED) = True
				Next
			Finally
				_isBinding = False
			End Try
			IsDirty = True
			If key IsNot Nothing Then SelectRowByKey(key)
			If IsRaisingEvents() Then RaiseEvent GridChanged(Me, CurrentRow)
		End Sub

		Private Sub UpdateSummary()
			Dim parts As New List(Of String)
			For Each column In _columns.Where(Function(c) c.SummaryType <> ColumnSummaryType.None)
				If _data Is Nothing OrElse Not _data.Columns.Contains(column.ColumnName) Then Continue For
				Dim rows = _view.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) New GridRow(Me, r).Value(column))
				Dim total As Object
				If column.SummaryType = ColumnSummaryType.Count Then
					total = rows.Count
				Else
					total = rows.Where(Function(v) v IsNot Nothing).Sum(Function(v) CDec(v))
				End If
				Dim format = If(column.SummaryFormat, If(column.Format, "n2"))
				parts.Add($"{If(column.Caption, column.ColumnName).Replace(vbNewLine, " ")}: {CType(total, IFormattable).ToString(format, Nothing)}")
			Next
			_summary.Text = String.Join("     ", parts)
			_summary.Visible = parts.Count > 0
		End Sub

#End Region

#Region "View events"

		Private Function ColumnAt(columnIndex As Integer) As GridColumn
			If columnIndex < 0 OrElse columnIndex >= _view.Columns.Count Then Return Nothing
			Return TryCast(_view.Columns(columnIndex).Tag, GridColumn)
		End Function

		Private Function RowAt(rowIndex As Integer) As GridRow
			If rowIndex < 0 OrElse rowIndex >= _view.Rows.Count Then Return Nothing
			Return New GridRow(Me, _view.Rows(rowIndex))
		End Function

		Private Sub View_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles _view.CellContentClick
			' A tick (click or Space) takes its value at once: Mono marks the cell dirty only once it is left.
			If TypeOf _view.CurrentCell Is DataGridViewCheckBoxCell AndAlso _view.IsCurrentCellInEditMode Then
				_view.CommitEdit(DataGridViewDataErrorContexts.Commit)
				EndCurrentEdit()
			End If
			Dim column = ColumnAt(e.ColumnIndex)
			Dim row = RowAt(e.RowIndex)
			If column Is Nothing OrElse row Is Nothing OrElse row.IsNewRow Then Return
			If column.ColumnType = ColumnType.Button Then
				If Not IsButtonActive(column, column.IsDataAction, column.Access, column.RuleColumn, row.ViewRow) Then Return
				Settings.WFSV.LogUserActivity.Invoke($"{Name} {column.ColumnName} Clicked")
				If IsRaisingEvents() Then RaiseEvent ButtonClick(Me, column.ColumnName, row)
			ElseIf column.ColumnType = ColumnType.DropDownButton Then
				If Not IsButtonActive(column, False, column.Access, column.RuleColumn, row.ViewRow) Then Return
				ShowDropDownMenu(column, row, e)
			End If
		End Sub

		Private Sub ShowDropDownMenu(column As GridColumn, row As GridRow, e As DataGridViewCellEventArgs)
			Dim menu As New ContextMenuStrip
			For Each item In column.DropDownButtonMenuItems
				If item.Access = GridAccess.Hidden Then Continue For
				If item.RuleColumn IsNot Nothing AndAlso Not CBool(If(row.Value(item.RuleColumn), False)) Then Continue For
				Dim menuItem = New ToolStripMenuItem(item.Caption, item.Image) With {
					.Enabled = IsButtonActive(column, item.IsDataAction, item.Access, Nothing, row.ViewRow)}
				Dim buttonName = item.Name
				AddHandler menuItem.Click,
					Sub(s, args)
						Settings.WFSV.LogUserActivity.Invoke($"{Name} {buttonName} Clicked")
						If IsRaisingEvents() Then RaiseEvent ButtonClick(Me, buttonName, row)
					End Sub
				menu.Items.Add(menuItem)
			Next
			If menu.Items.Count = 0 Then Return
			Dim cell = _view.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)
			menu.Show(_view, New Point(cell.Left, cell.Bottom))
		End Sub

		Private Sub View_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles _view.CellClick
			Dim column = ColumnAt(e.ColumnIndex)
			Dim row = RowAt(e.RowIndex)
			If column Is Nothing OrElse row Is Nothing Then Return
			If IsRaisingEvents() Then RaiseEvent RowClick(Me, column, row)
		End Sub

		Private Sub View_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles _view.CellDoubleClick
			Dim row = RowAt(e.RowIndex)
			If row Is Nothing OrElse row.IsNewRow Then Return
			Dim column = ColumnAt(e.ColumnIndex)
			' A double-click on a button is its click, not the row's.
			If column IsNot Nothing AndAlso (column.ColumnType = ColumnType.Button OrElse column.ColumnType = ColumnType.DropDownButton) Then Return
			If IsRaisingEvents() Then RaiseEvent RowDoubleClick(Me, row)
		End Sub

		Private Sub View_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles _view.CellBeginEdit
			_editStartValue = _view.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
		End Sub

		Private Sub View_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles _view.CellValueChanged
			If _isBinding OrElse _isRaising Then Return
			' Mono writes a cell back when its edit ends, changed or not: an unchanged cell is no change.
			Dim current = _view.CurrentCell
			If current IsNot Nothing AndAlso current.RowIndex = e.RowIndex AndAlso current.ColumnIndex = e.ColumnIndex Then
				If Object.Equals(current.Value, _editStartValue) Then Return
				_editStartValue = current.Value
			End If
			Dim column = ColumnAt(e.ColumnIndex)
			Dim row = RowAt(e.RowIndex)
			If column Is Nothing OrElse row Is Nothing Then Return
			MarkChanged(row)
			If row.DataRow Is _untouchedRow Then _untouchedRow = Nothing
			UpdateSummary()
			If IsRaisingEvents() Then
				_isRaising = True
				Try
					RaiseEvent CellValueChanged(Me, column, row)
					RaiseEvent GridChanged(Me, row)
				Finally
					_isRaising = False
				End Try
			End If
		End Sub

		''' <summary>Sets COLUMN_HASCHANGED on the row and IsDirty on the grid.</summary>
		Private Sub MarkChanged(row As GridRow)
			Dim dataRow = row.DataRow
			If dataRow IsNot Nothing AndAlso dataRow.RowState <> DataRowState.Deleted AndAlso dataRow.Table.Columns.Contains(COLUMN_HASCHANGED) Then
				_isBinding = True
				Try
					dataRow(COLUMN_HASCHANGED) = True
				Finally
					_isBinding = False
				End Try
			End If
			IsDirty = True
		End Sub

		Private Sub View_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles _view.CurrentCellDirtyStateChanged
			' Check boxes and combo boxes take their value at once, not when the cell is left.
			If _view.IsCurrentCellDirty AndAlso (TypeOf _view.CurrentCell Is DataGridViewCheckBoxCell OrElse TypeOf _view.CurrentCell Is DataGridViewComboBoxCell) Then
				_view.CommitEdit(DataGridViewDataErrorContexts.Commit)
				' Into the data row too: Mono's view drops a row's pending edit when the row is left.
				EndCurrentEdit()
			End If
		End Sub

		Private Sub View_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles _view.EditingControlShowing
			Dim column = ColumnAt(_view.CurrentCell.ColumnIndex)
			Dim row = RowAt(_view.CurrentCell.RowIndex)
			Dim combo = TryCast(e.Control, DataGridViewComboBoxEditingControl)
			Dim value = _view.CurrentCell.Value
			If combo IsNot Nothing Then
				' Mono's combo editor opens on its list's first item: it takes the cell's own item, or
				' none for an empty cell.
				_isBinding = True
				Try
					If value IsNot Nothing AndAlso Not IsDBNull(value) Then combo.SelectedValue = value Else combo.SelectedIndex = -1
				Finally
					_isBinding = False
				End Try
				' Mono's editor never marks the cell dirty on a pick: the pick is committed to the row at once.
				RemoveHandler combo.SelectionChangeCommitted, AddressOf Combo_SelectionChangeCommitted
				AddHandler combo.SelectionChangeCommitted, AddressOf Combo_SelectionChangeCommitted
			End If
			If column IsNot Nothing AndAlso row IsNot Nothing AndAlso IsRaisingEvents() Then RaiseEvent CellEditorInitialised(Me, column, row)
		End Sub

		Private Sub Combo_SelectionChangeCommitted(sender As Object, e As EventArgs)
			_view.CommitEdit(DataGridViewDataErrorContexts.Commit)
			EndCurrentEdit()
		End Sub

		Private Sub View_DefaultValuesNeeded(sender As Object, e As DataGridViewRowEventArgs) Handles _view.DefaultValuesNeeded
			For Each column In _columns.Where(Function(c) c.DefaultValue IsNot Nothing AndAlso _view.Columns.Contains(c.ColumnName))
				e.Row.Cells(column.ColumnName).Value = column.DefaultValue
			Next
		End Sub

		''' <summary>
		''' The view. Mono's DataGridView, on entering the new-row line of a bound list, asks the list
		''' for new items twice and leaves rows bound to nothing (a cell written there throws): here
		''' the line is handed to the grid, which adds the data row itself.
		''' </summary>
		Private Class View
			Inherits DataGridView
			Public Event NewRowEntered(columnIndex As Integer)
			Public Clicked As Boolean
			Protected Overrides Sub OnUserAddedRow(e As DataGridViewRowEventArgs)
				' The column clicked into, else the current one, else the first shown.
				Dim columnIndex = HitTest(PointToClient(MousePosition).X, PointToClient(MousePosition).Y).ColumnIndex
				If columnIndex < 0 Then columnIndex = If(CurrentCell IsNot Nothing, CurrentCell.ColumnIndex, Columns.Cast(Of DataGridViewColumn).First(Function(c) c.Visible).Index)
				Clicked = CInt(MouseButtons) <> 0
				If DataSource Is Nothing Then MyBase.OnUserAddedRow(e) Else RaiseEvent NewRowEntered(columnIndex)
			End Sub
		End Class

		''' <summary>
		''' A combo cell. Mono's parses the item's text as the cell's value: here the value is that of
		''' the item picked in the editor, else of the item with that text.
		''' </summary>
		Private Class ComboCell
			Inherits DataGridViewComboBoxCell
			Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As System.ComponentModel.TypeConverter, valueTypeConverter As System.ComponentModel.TypeConverter) As Object
				Dim column = TryCast(OwningColumn, DataGridViewComboBoxColumn)
				Dim list = TryCast(column?.DataSource, DataTable)
				If list Is Nothing OrElse Not list.Columns.Contains(column.ValueMember) OrElse Not list.Columns.Contains(column.DisplayMember) Then Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
				Dim editor = TryCast(DataGridView?.EditingControl, DataGridViewComboBoxEditingControl)
				If editor IsNot Nothing AndAlso DataGridView.CurrentCell Is Me AndAlso editor.SelectedIndex >= 0 Then Return If(editor.SelectedValue, DBNull.Value)
				Dim item = list.Rows.Cast(Of DataRow).FirstOrDefault(Function(r) String.Equals(r(column.DisplayMember).ToString, If(formattedValue, "").ToString))
				Return If(item Is Nothing, DBNull.Value, item(column.ValueMember))
			End Function
		End Class

		''' <summary>
		''' A text cell. Mono's reads its editor's text as a plain number, so the text a number column
		''' shows ("40.0 %", "1,250.50") failed and held the cell in edit: here a percent is its fraction
		''' (0.4), and a number type's text is read in any number style, as .NET's grid reads it. A value
		''' outside its column's MinValue to MaxValue is refused as text a number cannot take is.
		''' </summary>
		Friend Class TextCell
			Inherits DataGridViewTextBoxCell
			Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As System.ComponentModel.TypeConverter, valueTypeConverter As System.ComponentModel.TypeConverter) As Object
				Dim value = ParseText(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
				Dim column = TryCast(OwningColumn?.Tag, GridColumn)
				If column IsNot Nothing AndAlso value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso TypeOf value IsNot String AndAlso
					((column.MinValue IsNot Nothing AndAlso value < column.MinValue) OrElse (column.MaxValue IsNot Nothing AndAlso value > column.MaxValue)) Then
					Throw New FormatException($"The value must be from {column.MinValue} to {column.MaxValue}.")
				End If
				Return value
			End Function

			Friend Function ParseText(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As System.ComponentModel.TypeConverter, valueTypeConverter As System.ComponentModel.TypeConverter) As Object
				Dim text = TryCast(formattedValue, String)
				Dim percentSymbol = Globalization.NumberFormatInfo.GetInstance(cellStyle.FormatProvider).PercentSymbol
				Dim number As Double
				If If(cellStyle.Format, "").StartsWith("p", StringComparison.OrdinalIgnoreCase) AndAlso text IsNot Nothing AndAlso text.Contains(percentSymbol) AndAlso
					Double.TryParse(text.Replace(percentSymbol, ""), Globalization.NumberStyles.Number, cellStyle.FormatProvider, number) Then Return number / 100
				' Mono leaves a bound column's ValueType Object: the type is the data column's.
				Dim type = If(ValueType Is GetType(Object), TryCast(DataGridView?.DataSource, DataView)?.Table.Columns(OwningColumn.DataPropertyName)?.DataType, ValueType)
				Dim parse = type?.GetMethod("Parse", {GetType(String), GetType(Globalization.NumberStyles), GetType(IFormatProvider)})
				' Text equal to the style's NullValue ("") is no value, as in .NET; Mono's base cell cannot read it as a number.
				If parse IsNot Nothing AndAlso Equals(text, cellStyle.NullValue) Then Return cellStyle.DataSourceNullValue
				If parse IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(text) Then
					Try
						Return parse.Invoke(Nothing, {text, Globalization.NumberStyles.Any, cellStyle.FormatProvider})
					Catch ex As Reflection.TargetInvocationException
						' Text a number cannot take, which the base cell of an Object column would pass on as text.
						Throw ex.InnerException
					End Try
				End If
				Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
			End Function
		End Class

		''' <summary>
		''' Mono hands the mouse wheel to the window it last focused, which is none of the grid's
		''' until it is clicked and is lost once a dialog has closed: the wheel over a grid goes to it.
		''' </summary>
		Private Class WheelFilter
			Implements IMessageFilter
			Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
				If m.Msg <> &H20A OrElse WinForms.Base.App.MainForm Is Nothing Then Return False
				Dim target As Control = WinForms.Base.App.MainForm.CurrentForm
				Dim child As Control = target
				Do While child IsNot Nothing
					target = child
					child = target.GetChildAtPoint(target.PointToClient(Cursor.Position), GetChildAtPointSkip.Invisible)
				Loop
				Do Until target Is Nothing OrElse TypeOf target Is View
					target = target.Parent
				Loop
				If target Is Nothing OrElse target.Handle = m.HWnd Then Return False
				' A window under the pointer that has the wheel (an open list, a cell's editor) keeps it.
				Dim focused As Control = Control.FromHandle(m.HWnd)
				If focused IsNot Nothing AndAlso Not focused.Contains(target) AndAlso focused.RectangleToScreen(focused.ClientRectangle).Contains(Cursor.Position) Then Return False
				m.HWnd = target.Handle
				target.WindowTarget.OnMessage(m)
				Return True
			End Function
		End Class

		Private Sub View_NewRowEntered(columnIndex As Integer) Handles _view.NewRowEntered
			If _isBinding OrElse _isAddingRow OrElse _data Is Nothing Then Return
			' Once the view has finished moving into the line.
			_isAddingRow = True
			If _view.IsHandleCreated Then _view.BeginInvoke(New Action(Of Integer)(AddressOf AddDataRow), columnIndex) Else AddDataRow(columnIndex)
		End Sub

		Private Sub View_UserAddedRow(sender As Object, e As DataGridViewRowEventArgs) Handles _view.UserAddedRow
			' The row being typed into is the one above the new-row line.
			Dim row = RowAt(e.Row.Index - 1)
			If row Is Nothing Then Return
			EndCurrentEdit()
			If row.DataRow IsNot Nothing Then _addedRows.Add(row.DataRow)
			RaiseAddedRow(row)
		End Sub

		''' <summary>
		''' Adds the data row of the new-row line (column defaults, next SORTORDER), binds it, moves
		''' into it at columnIndex and raises AddedRow and GridChanged.
		''' </summary>
		Private Sub AddDataRow(columnIndex As Integer)
			Try
				AddDataRowCore(columnIndex)
			Finally
				_isAddingRow = False
			End Try
		End Sub

		Private Sub AddDataRowCore(columnIndex As Integer)
			If _data Is Nothing Then Return
			DropUntouchedRow()
			Dim dataRow = _data.NewRow
			For Each column In _columns.Where(Function(c) c.DefaultValue IsNot Nothing AndAlso _data.Columns.Contains(c.ColumnName))
				dataRow(column.ColumnName) = column.DefaultValue
			Next
			If _data.Columns.Contains(COLUMN_SORTORDER) Then
				Dim orders = _data.Rows.Cast(Of DataRow).Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso Not r.IsNull(COLUMN_SORTORDER)).Select(Function(r) Convert.ToInt32(r(COLUMN_SORTORDER)))
				dataRow(COLUMN_SORTORDER) = If(orders.Any, orders.Max + 1, 1)
			End If
			_isBinding = True
			Try
				' Binding again drops the rows Mono left bound to nothing.
				_data.Rows.Add(dataRow)
				_view.DataSource = Nothing
				Dim view As New DataView(_data)
				If _data.Columns.Contains(COLUMN_SORTORDER) Then view.Sort = $"[{COLUMN_SORTORDER}]"
				_view.DataSource = view
				SettleCurrentCell()
			Finally
				_isBinding = False
			End Try
			_addedRows.Add(dataRow)
			_untouchedRow = dataRow
			_wasDirty = IsDirty
			Dim viewRow = _view.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) TryCast(r.DataBoundItem, DataRowView)?.Row Is dataRow)
			If viewRow Is Nothing Then Return
			_view.CurrentCell = viewRow.Cells(columnIndex)
			' The screen's handlers (which may end an edit or set permissions) run before the typing.
			RaiseAddedRow(New GridRow(Me, viewRow))
			' A click into the line on a check box ticks it, as on any other row (binding again lost the tick).
			If _view.Clicked AndAlso TypeOf _view.CurrentCell Is DataGridViewCheckBoxCell AndAlso Not _view.CurrentCell.ReadOnly Then
				_view.CurrentCell.Value = Not (TypeOf _view.CurrentCell.Value Is Boolean AndAlso CBool(_view.CurrentCell.Value))
				EndCurrentEdit()
			End If
			If _view.CurrentCell IsNot Nothing AndAlso Not _view.CurrentCell.ReadOnly Then _view.BeginEdit(True)
		End Sub

		Private Sub View_CurrentCellChanged(sender As Object, e As EventArgs) Handles _view.CurrentCellChanged
			' Once the view has finished moving out of the row.
			If _untouchedRow IsNot Nothing AndAlso Not _isBinding AndAlso _view.IsHandleCreated Then _view.BeginInvoke(New Action(AddressOf DropUntouchedRow))
		End Sub

		''' <summary>
		''' Drops the row added from the new-row line once it is left with nothing typed into it (as a
		''' new row left untouched is never committed) and gives back the grid's changed state.
		''' </summary>
		Private Sub DropUntouchedRow()
			Dim dataRow = _untouchedRow
			If dataRow Is Nothing OrElse CurrentRow?.DataRow Is dataRow Then Return
			_untouchedRow = Nothing
			' One removed with X is gone already.
			If dataRow.RowState = DataRowState.Detached Then Return
			_addedRows.Remove(dataRow)
			dataRow.Table.Rows.Remove(dataRow)
			IsDirty = _wasDirty
			UpdateSummary()
			If IsRaisingEvents() Then RaiseEvent GridChanged(Me, Nothing)
		End Sub

		Private Sub RaiseAddedRow(row As GridRow)
			MarkChanged(row)
			If IsRaisingEvents() Then
				_isRaising = True
				Try
					RaiseEvent AddedRow(Me, row)
					RaiseEvent GridChanged(Me, row)
				Finally
					_isRaising = False
				End Try
			End If
		End Sub

		Private Sub View_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles _view.DataError
			' A value the cell cannot take (text in a number, a value missing from a combo list) is
			' shown on the cell instead of an error dialog.
			If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then _view.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = e.Exception?.Message
			e.ThrowException = False
		End Sub

		Private Sub View_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles _view.Validating
			' Text the current cell cannot take keeps the focus in the grid, as in .NET, so no Save or
			' Cancel runs past it until it is corrected or Esc gives back the cell's value.
			If _view.IsCurrentCellInEditMode AndAlso Not _view.EndEdit() Then e.Cancel = True
		End Sub

		Private Sub View_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles _view.CellEndEdit
			If e.RowIndex >= 0 AndAlso e.RowIndex < _view.Rows.Count Then _view.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = ""
		End Sub

		Private Sub View_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles _view.CellFormatting
			Dim column = ColumnAt(e.ColumnIndex)
			Dim row = RowAt(e.RowIndex)
			If column Is Nothing OrElse row Is Nothing OrElse row.IsNewRow Then Return
			Dim dataRow = row.DataRow
			Dim hasError = dataRow IsNot Nothing AndAlso dataRow.RowState <> DataRowState.Deleted AndAlso dataRow.Table.Columns.Contains(COLUMN_ERRORFLAG) AndAlso
				Not dataRow.IsNull(COLUMN_ERRORFLAG) AndAlso CBool(dataRow(COLUMN_ERRORFLAG))
			If hasError Then e.CellStyle.BackColor = Color.MistyRose
			If dataRow IsNot Nothing AndAlso dataRow.RowState <> DataRowState.Deleted AndAlso dataRow.Table.Columns.Contains(COLUMN_ISDELETED) AndAlso
				Not dataRow.IsNull(COLUMN_ISDELETED) AndAlso CBool(dataRow(COLUMN_ISDELETED)) Then
				' A row marked for deletion stays in view, struck through, until the save.
				e.CellStyle.Font = New Font(If(e.CellStyle.Font, _view.Font), FontStyle.Strikeout)
				e.CellStyle.ForeColor = SystemColors.GrayText
			End If
			If column.ColumnName = COLUMN_ERRORBUTTON Then
				' The red mark of a row that failed to save; clicking it (RowClick) shows the text.
				e.Value = If(hasError, "!", "")
				e.CellStyle.ForeColor = Color.Red
				e.CellStyle.Font = New Font(_view.Font, FontStyle.Bold)
				e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
				If hasError AndAlso dataRow.Table.Columns.Contains(COLUMN_ERRORTEXT) Then _view.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = dataRow(COLUMN_ERRORTEXT).ToString
				e.FormattingApplied = True
			ElseIf _useDisabledCellColor AndAlso Not IsEditable(column) Then
				e.CellStyle.BackColor = DisabledCellColor
			End If
			Dim combo = TryCast(_view.Columns(e.ColumnIndex), DataGridViewComboBoxColumn)
			Dim list = TryCast(combo?.DataSource, DataTable)
			If list IsNot Nothing AndAlso e.Value IsNot Nothing AndAlso Not IsDBNull(e.Value) AndAlso list.Columns.Contains(combo.ValueMember) AndAlso list.Columns.Contains(combo.DisplayMember) Then
				' Mono's combo cell shows the value itself: the grid shows the item's text.
				Dim item = list.Rows.Cast(Of DataRow).FirstOrDefault(Function(r) String.Equals(r(combo.ValueMember).ToString, e.Value.ToString))
				If item IsNot Nothing Then
					e.Value = item(combo.DisplayMember).ToString
					e.FormattingApplied = True
				End If
			End If
		End Sub

		Private Sub View_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles _view.CellPainting
			' A button turned off for its row by its rule column is drawn as an empty cell.
			Dim column = ColumnAt(e.ColumnIndex)
			If column Is Nothing OrElse e.RowIndex < 0 OrElse column.RuleColumn Is Nothing Then Return
			If column.ColumnType <> ColumnType.Button AndAlso column.ColumnType <> ColumnType.DropDownButton Then Return
			Dim rule = RowAt(e.RowIndex)?.Value(column.RuleColumn)
			If rule IsNot Nothing AndAlso CBool(rule) Then Return
			e.PaintBackground(e.CellBounds, False)
			e.Handled = True
		End Sub

#End Region

	End Class
End Namespace
