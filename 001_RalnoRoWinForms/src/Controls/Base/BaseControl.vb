Namespace Controls.Base
	''' <summary>
	''' Base of every framework control: a UserControl that hosts one inner control, carries the
	''' control's permissions and shows the effective permission (hidden, disabled, read only or full
	''' access) when ControlPermissions.ApplyPermissionType pushes it here.
	''' </summary>
	Public MustInherit Class BaseControl
		Inherits UserControl
		Implements Security.IPermissionOwner

#Region "Enums"

		''' <summary>How LayoutPanel.AddComponent anchors a component to its container.</summary>
		Public Enum AnchorActions
			None = 0
			Anchor_To_Container_And_Resize
			Anchor_To_Container_And_Resize_Horizontal
			Anchor_To_Container_And_Resize_Vertical
			Anchor_To_Container_Horizontally
			Centre_To_Container_Vertically
			Right_To_Container
			Right_To_Left_Of_Component
		End Enum

		Public Enum ScaleActions
			None = 0
			Scale_To_Fit
		End Enum

#End Region

#Region "Fields"

		' The text at the last reset; HasTextChanged compares against it.
		Protected _prevText As String = ""
		' True for controls that take the height of their row (multi-line boxes, grids).
		Protected _isStretchy As Boolean = False
		Private ReadOnly _controlPermissions As Security.ControlPermissions
		Private _defaultTabStop As Boolean = True
		Private _isReadOnly As Boolean = False

#End Region

#Region "Public Properties"

		Public ReadOnly Property ControlPermissions As Security.ControlPermissions
			Get
				Return _controlPermissions
			End Get
		End Property

		''' <summary>The Telerik control the framework control wraps, if any.</summary>
		Friend Overridable ReadOnly Property TelerikControl As Telerik.WinControls.RadControl
			Get
				Return Nothing
			End Get
		End Property

		Public ReadOnly Property IsStretchy As Boolean
			Get
				Return _isStretchy
			End Get
		End Property

		''' <summary>An input of a filter panel: Enter applies the filter even without an edit.</summary>
		Public Property IsFilter As Boolean

		''' <summary>Caption of an input in the filter panel (white text on a label).</summary>
		Public Overridable Property IsFilterLabel As Boolean

		''' <summary>Save needs a value here; the label's caption ends in "*".</summary>
		Public Property IsRequired As Boolean

		''' <summary>Back colour shown while the permission is read only.</summary>
		Public Property ReadOnlyBackColor As Color = SystemColors.Control

		''' <summary>Back colour shown while the permission gives full access.</summary>
		Public Property FullAccessBackColor As Color = SystemColors.Window

		''' <summary>False keeps keyboard tabbing off the control (Cancel/Save buttons).</summary>
		Public Property DefaultTabStop As Boolean
			Get
				Return _defaultTabStop
			End Get
			Set(value As Boolean)
				_defaultTabStop = value
				TabStop = value
			End Set
		End Property

		''' <summary>True while the applied permission is read only.</summary>
		Public ReadOnly Property IsReadOnly As Boolean
			Get
				Return _isReadOnly
			End Get
		End Property

#End Region

#Region "Public Methods"

		Public Sub New()
			MyBase.New()
			_controlPermissions = CreateControlPermissions()
			Margin = New Padding(0)
			Padding = New Padding(0)
			Dock = DockStyle.Fill
		End Sub

		''' <summary>Recomputes and shows the effective permission (same as ControlPermissions.ApplyPermissionType).</summary>
		Public Sub ApplyPermissionType()
			ControlPermissions.ApplyPermissionType()
		End Sub

		Public Sub ApplyPermissions()
			ControlPermissions.ApplyPermissionType()
		End Sub

		Public Overridable Sub ApplyHidden() Implements Security.IPermissionOwner.ApplyHidden
			_isReadOnly = False
			Visible = False
		End Sub

		Public Overridable Sub ApplyDisabled() Implements Security.IPermissionOwner.ApplyDisabled
			_isReadOnly = False
			Visible = True
			Enabled = False
		End Sub

		Public Overridable Sub ApplyReadOnly()
			_isReadOnly = True
			Visible = True
			Enabled = True
			TabStop = False
		End Sub

		''' <summary>A filter input changes no data, so read access leaves it usable.</summary>
		Private Sub ApplyReadOnlyPermission() Implements Security.IPermissionOwner.ApplyReadOnly
			If IsFilter Then ApplyFullAccess() Else ApplyReadOnly()
		End Sub

		Public Overridable Sub ApplyFullAccess() Implements Security.IPermissionOwner.ApplyFullAccess
			_isReadOnly = False
			Visible = True
			Enabled = True
			TabStop = _defaultTabStop
		End Sub

#End Region

#Region "Protected Methods"

		''' <summary>The permissions object of this control (a grid passes its permissions on to its columns).</summary>
		Protected Overridable Function CreateControlPermissions() As Security.ControlPermissions
			Return New Security.ControlPermissions(Me)
		End Function

		''' <summary>
		''' First handler of a key in the inner editor. Read-only controls swallow the keys that
		''' would edit; function keys and Alt shortcuts are left to the form (KeyPreview). Safe to run
		''' twice for one key.
		''' </summary>
		Protected Overridable Sub EditBox_GenericKeyDown(sender As Object, e As KeyEventArgs)
			If _isReadOnly AndAlso (e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back) Then
				e.Handled = True
				e.SuppressKeyPress = True
			End If
		End Sub

		''' <summary>Raises the event only while events are not suppressed.</summary>
		Protected Shared Function IsRaisingEvents() As Boolean
			Return Not Settings.WFSV.IsSuppressEvents
		End Function

#End Region

	End Class
End Namespace
