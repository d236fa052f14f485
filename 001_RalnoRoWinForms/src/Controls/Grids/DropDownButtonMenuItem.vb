Namespace Controls.Grids
	''' <summary>
	''' Menu item of a drop-down button column (ParentColumnName names the column). Choosing it raises
	''' the grid's ButtonClick with the item's Name. It shows while its permission is not hidden and,
	''' when a RuleColumn is given, while that Boolean column is True for the row.
	''' </summary>
	Public Class DropDownButtonMenuItem
		Implements Security.IPermissionOwner
		''' <summary>
		''' The permissions object decides this item's access and reports it back through the four
		''' Apply methods below, with this item as the owner.
		''' </summary>
		Private ReadOnly _controlPermissions As Security.ControlPermissions
		''' <summary>
		''' The access last applied. It starts at Full, so an item whose permissions were never
		''' applied reports full access.
		''' </summary>
		Private _access As GridAccess = GridAccess.Full

		Public Sub New(name As String,
					   caption As String,
					   Optional image As Object = Nothing,
					   Optional parentColumnName As String = Nothing,
					   Optional securityGroup As String = Nothing,
					   Optional isDoubleClickItem As Boolean = False,
					   Optional isDataAction As Boolean = False,
					   Optional itemType As DropDownButtonMenuItemType = DropDownButtonMenuItemType.Standard,
					   Optional tag As Object = Nothing,
					   Optional ruleColumn As GridColumn = Nothing)
			' This is created first because the security group is set on it a few lines below.
			_controlPermissions = New Security.ControlPermissions(Me)
			Me.Name = name
			Me.Caption = caption
			' An image argument that is not an Image becomes Nothing, so the item has no image
			' instead of failing.
			Me.Image = TryCast(image, Image)
			Me.ParentColumnName = parentColumnName
			ControlPermissions.SecurityGroup = securityGroup
			Me.IsDoubleClickItem = isDoubleClickItem
			Me.IsDataAction = isDataAction
			Me.ItemType = itemType
			Me.Tag = tag
			Me.RuleColumn = ruleColumn
		End Sub

		Public ReadOnly Property Name As String
		Public ReadOnly Property Caption As String
		Public ReadOnly Property Image As Image
		Public ReadOnly Property ParentColumnName As String
		Public ReadOnly Property IsDoubleClickItem As Boolean
		Public ReadOnly Property IsDataAction As Boolean
		Public ReadOnly Property ItemType As DropDownButtonMenuItemType
		Public ReadOnly Property Tag As Object
		''' <summary>
		''' This is the only settable property; every other value is fixed by the constructor.
		''' </summary>
		Public Property RuleColumn As GridColumn

		Public ReadOnly Property ControlPermissions As Security.ControlPermissions
			Get
				Return _controlPermissions
			End Get
		End Property

		Friend ReadOnly Property Access As GridAccess
			Get
				Return _access
			End Get
		End Property

		''' <summary>
		''' Each Apply method only records a level in _access for the grid to read through Access.
		''' Unlike BaseControl, nothing is shown, hidden or enabled here.
		''' </summary>
		Public Sub ApplyHidden() Implements Security.IPermissionOwner.ApplyHidden
			_access = GridAccess.Hidden
		End Sub

		Public Sub ApplyDisabled() Implements Security.IPermissionOwner.ApplyDisabled
			_access = GridAccess.Disabled
		End Sub

		Public Sub ApplyReadOnly() Implements Security.IPermissionOwner.ApplyReadOnly
			_access = GridAccess.ReadOnly
		End Sub

		Public Sub ApplyFullAccess() Implements Security.IPermissionOwner.ApplyFullAccess
			_access = GridAccess.Full
		End Sub

	End Class
End Namespace
