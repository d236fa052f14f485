Namespace Controls.Grids
	''' <summary>
	''' Definition of one grid column, kept in a screen's Grid_Columns holder. The grid builds its
	''' columns from these instances and hands the same instances back in its events, so callers
	''' compare columns by reference. The column's permission (hidden, disabled, read only or full
	''' access) is shown by the grid.
	''' </summary>
	Public Class GridColumn
		Implements Security.IPermissionOwner

		''' <summary>Raised when the applied permission changes.</summary>
		Friend Event AccessChanged(sender As GridColumn)

		Private ReadOnly _controlPermissions As Security.ControlPermissions
		Private _access As GridAccess = GridAccess.Full

#Region "Constructor"

		''' <summary>
		''' Positional parameters as the screens pass them; the trailing Optional parameters take the
		''' other names some screens give in named arguments, and count only when given.
		''' </summary>
		Public Sub New(name As String,
					   Optional columnType As ColumnType = ColumnType.Text,
					   Optional caption As String = Nothing,
					   Optional width As Integer? = Nothing,
					   Optional pinnedPosition As Telerik.WinControls.UI.PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition.None,
					   Optional defaultControlType As Security.PermissionType = Nothing,
					   Optional isDoubleClickColumn As Boolean = False,
					   Optional isDataAction As Boolean = False,
					   Optional isEditable As Boolean = False,
					   Optional isRequired As Boolean = False,
					   Optional maxLength As Integer? = Nothing,
					   Optional minValue As Object = Nothing,
					   Optional maxValue As Object = Nothing,
					   Optional securityGroup As String = Nothing,
					   Optional summaryType As ColumnSummaryType = ColumnSummaryType.None,
					   Optional summaryFormat As String = Nothing,
					   Optional wrapText As Boolean = False,
					   Optional defaultValue As Object = Nothing,
					   Optional horizontalContentAlignment As ContentAlignment = ContentAlignment.MiddleLeft,
					   Optional valueMember As String = Nothing,
					   Optional displayMember As String = Nothing,
					   Optional dropDownButtonMenuItems As List(Of DropDownButtonMenuItem) = Nothing,
					   Optional format As String = Nothing,
					   Optional exportFormat As String = Nothing,
					   Optional ruleColumn As GridColumn = Nothing,
					   Optional headerGroup As String = Nothing,
					   Optional type As ColumnType? = Nothing,
					   Optional isButton As Boolean = False,
					   Optional isPinned As Telerik.WinControls.UI.PinnedColumnPosition? = Nothing,
					   Optional columnPin As Telerik.WinControls.UI.PinnedColumnPosition? = Nothing,
					   Optional pinnedColumnPosition As Telerik.WinControls.UI.PinnedColumnPosition? = Nothing,
					   Optional permissionType As Security.PermissionType? = Nothing,
					   Optional editPermissionGroup As String = Nothing,
					   Optional columnWidth As Integer? = Nothing,
					   Optional displayFormat As String = Nothing,
					   Optional decimalPlaces As String = Nothing,
					   Optional visibleFormat As String = Nothing,
					   Optional visibleFormatInDesigner As String = Nothing,
					   Optional inputMaskString As String = Nothing,
					   Optional textAlign As ContentAlignment? = Nothing,
					   Optional horizontalAlignment As ContentAlignment? = Nothing,
					   Optional horizontalHeaderAlignment As ContentAlignment? = Nothing)

			_controlPermissions = New Security.ControlPermissions(Me) With {.IsDesignHiding = True}
			ColumnName = name
			Me.ColumnType = If(type, If(isButton, ColumnType.Button, columnType))
			' A drop-down given menu items (Team Leave's "Related Actions >>") is a drop-down button.
			If Me.ColumnType = ColumnType.ComboBox AndAlso dropDownButtonMenuItems?.Count > 0 Then Me.ColumnType = ColumnType.DropDownButton
			Me.Caption = caption
			Me.Width = If(width, columnWidth)
			Me.PinnedPosition = If(isPinned, If(columnPin, If(pinnedColumnPosition, pinnedPosition)))
			ControlPermissions.DesignPermissionType = If(permissionType, defaultControlType)
			' A column that names neither a caption nor a permission (the state and key columns of
			' many screens) is data the grid carries but does not show.
			If ControlPermissions.DesignPermissionType = Security.PermissionType.None AndAlso caption Is Nothing Then
				ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
			End If
			ControlPermissions.SecurityGroup = If(securityGroup, editPermissionGroup)
			Me.IsDoubleClickColumn = isDoubleClickColumn
			Me.IsDataAction = isDataAction
			Me.IsEditable = isEditable
			Me.IsRequired = isRequired
			Me.MaxLength = maxLength
			Me.MinValue = minValue
			Me.MaxValue = maxValue
			Me.SummaryType = summaryType
			Me.SummaryFormat = summaryFormat
			Me.WrapText = wrapText
			Me.DefaultValue = defaultValue
			Me.HorizontalContentAlignment = If(textAlign, If(horizontalAlignment, horizontalContentAlignment))
			Me.HeaderAlignment = horizontalHeaderAlignment
			Me.ValueMember = valueMember
			Me.DisplayMember = displayMember
			Me.DropDownButtonMenuItems = If(dropDownButtonMenuItems, New List(Of DropDownButtonMenuItem))
			Me.Format = If(format, If(displayFormat, If(decimalPlaces, If(visibleFormat, If(visibleFormatInDesigner, inputMaskString)))))
			Me.ExportFormat = If(exportFormat, Me.Format)
			Me.RuleColumn = ruleColumn
			Me.HeaderGroup = headerGroup
		End Sub

#End Region

#Region "Public Properties"

		''' <summary>The DataTable column (or, for buttons, the button name) of the column.</summary>
		Public ReadOnly Property ColumnName As String

		Public ReadOnly Property Name As String
			Get
				Return ColumnName
			End Get
		End Property

		Public ReadOnly Property ControlName As String
			Get
				Return ColumnName
			End Get
		End Property

		Public ReadOnly Property FullName As String
			Get
				Return ColumnName
			End Get
		End Property

		Public ReadOnly Property ControlPermissions As Security.ControlPermissions
			Get
				Return _controlPermissions
			End Get
		End Property

		Public ReadOnly Property ColumnType As ColumnType
		Public Property Caption As String
		Public Property Width As Integer?
		Public Property PinnedPosition As Telerik.WinControls.UI.PinnedColumnPosition
		Public ReadOnly Property IsDoubleClickColumn As Boolean
		Public ReadOnly Property IsDataAction As Boolean
		Public Property IsEditable As Boolean
		Public Property IsRequired As Boolean
		Public Property MaxLength As Integer?
		Public Property MinValue As Object
		Public Property MaxValue As Object
		Public Property SummaryType As ColumnSummaryType
		Public Property SummaryFormat As String
		Public Property WrapText As Boolean
		Public Property DefaultValue As Object
		Public Property HorizontalContentAlignment As ContentAlignment
		Public Property HeaderAlignment As ContentAlignment?
		Public Property ValueMember As String
		Public Property DisplayMember As String
		Public ReadOnly Property DropDownButtonMenuItems As List(Of DropDownButtonMenuItem)
		Public Property Format As String
		Public Property ExportFormat As String
		''' <summary>A Boolean data column that shows and enables this column's cell per row.</summary>
		Public Property RuleColumn As GridColumn
		''' <summary>Caption of a group of columns (shown above the caption).</summary>
		Public Property HeaderGroup As String

		Friend ReadOnly Property Access As GridAccess
			Get
				Return _access
			End Get
		End Property

#End Region

#Region "Permissions"

		Public Sub ApplyHidden() Implements Security.IPermissionOwner.ApplyHidden
			SetAccess(GridAccess.Hidden)
		End Sub

		Public Sub ApplyDisabled() Implements Security.IPermissionOwner.ApplyDisabled
			SetAccess(GridAccess.Disabled)
		End Sub

		Public Sub ApplyReadOnly() Implements Security.IPermissionOwner.ApplyReadOnly
			SetAccess(GridAccess.ReadOnly)
		End Sub

		Public Sub ApplyFullAccess() Implements Security.IPermissionOwner.ApplyFullAccess
			SetAccess(GridAccess.Full)
		End Sub

		Private Sub SetAccess(access As GridAccess)
			If _access = access Then Return
			_access = access
			RaiseEvent AccessChanged(Me)
		End Sub

#End Region

		Public Overrides Function ToString() As String
			Return ColumnName
		End Function

	End Class

	''' <summary>What a permission lets the user do with a column, menu item or grid.</summary>
	Friend Enum GridAccess
		Hidden = 0
		Disabled = 1
		[ReadOnly] = 2
		Full = 3
	End Enum

End Namespace
