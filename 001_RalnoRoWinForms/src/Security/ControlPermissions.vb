Namespace Security
''' <summary>
''' The permission of one control, kept in layers: Design (the baseline set in Fields), the user's
''' right for SecurityGroup, State (the screen's rules), Modal (the screen's edit or lock mode),
''' Dependency and Runtime. The current permission is the most restrictive layer that is set
''' (None takes no part; with nothing set the control has full access). Nothing reaches the control
''' until ApplyPermissionType runs.
''' The Design layer gives the baseline edit right (ReadOnly, Disabled) but a Design Hidden or
''' AccessDenied does not hide: in the screens' Fields 527 controls get a Design value that means
''' hidden, 442 of them are never lifted by a later layer, and among them are required inputs
''' (TaxCapitalGainProperty.Editor's CurrencyIDComboBox, IsRequired with Design Invisible) and the
''' required filters of ProjectPrice/ClientPrice/EngagementLetter.List; screens that do show such a
''' control lift it with a later layer (Location.List's grid: Runtime Enabled). Hiding comes from the
''' security group (AccessDenied), State, Modal, Dependency and Runtime. A grid column's declared
''' Hidden does hide (IsDesignHiding): those are the data and state columns a grid carries.
''' </summary>
Public Class ControlPermissions : Implements IControlPermissions

    Private ReadOnly _owner As IPermissionOwner

    Public Sub New(Optional owner As IPermissionOwner = Nothing)
        _owner = owner
    End Sub

#Region "Layers"
    Public Property SecurityGroup As String Implements IControlPermissions.SecurityGroup
    Public Property DesignPermissionType As PermissionType Implements IControlPermissions.DesignPermissionType
    ''' <summary>Set by the screen's RefreshState rules; cleared by ResetState.</summary>
    Public Property StatePermissionType As PermissionType Implements IControlPermissions.StatePermissionType
    ''' <summary>The screen's edit or lock mode, kept apart from StatePermissionType.</summary>
    Public Property ModalPermissionType As PermissionType Implements IControlPermissions.ModalPermissionType
    Public Property DependencyPermissionType As PermissionType Implements IControlPermissions.DependencyPermissionType
    Public Property RuntimePermissionType As PermissionType Implements IControlPermissions.RuntimePermissionType
    ''' <summary>True where a Design Hidden or AccessDenied hides (grid columns).</summary>
    Friend Property IsDesignHiding As Boolean
#End Region

#Region "Current permission"
    ''' <summary>
    ''' The user's right for SecurityGroup: None when the control names no group or nobody is signed
    ''' in.
    ''' </summary>
    Public ReadOnly Property SecurityPermissionType As PermissionType
        Get
            If String.IsNullOrWhiteSpace(SecurityGroup) OrElse Settings.WFSV.CurrentUser Is Nothing Then
                Return PermissionType.None
            End If
            Return Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType(SecurityGroup)
        End Get
    End Property
    Public ReadOnly Property CurrentPermissionType As PermissionType Implements IControlPermissions.CurrentPermissionType
        Get
            Dim current As PermissionType = PermissionType.Enabled
            Dim design As PermissionType = DesignPermissionType
            If Not IsDesignHiding AndAlso (design = PermissionType.Hidden OrElse design = PermissionType.AccessDenied) Then design = PermissionType.None
            For Each layer In {design, SecurityPermissionType, StatePermissionType, ModalPermissionType, DependencyPermissionType, RuntimePermissionType}
                If layer <> PermissionType.None AndAlso layer < current Then
                    current = layer
                End If
            Next
            Return current
        End Get
    End Property
    ''' <summary>True while the screen holds the control in a modal mode.</summary>
    Public ReadOnly Property IsModal As Boolean Implements IControlPermissions.IsModal
        Get
            Return ModalPermissionType <> PermissionType.None
        End Get
    End Property
    Public ReadOnly Property IsCurrentPermissionType_NoAccess As Boolean
        Get
            Return CurrentPermissionType = PermissionType.AccessDenied
        End Get
    End Property
#End Region

#Region "Apply"
    ''' <summary>
    ''' Pushes the current permission to the owner control.
    ''' </summary>
    Public Sub ApplyPermissionType() Implements IControlPermissions.ApplyPermissionType
        If _owner Is Nothing Then Exit Sub
        Select Case CurrentPermissionType
            Case PermissionType.AccessDenied, PermissionType.Hidden
                _owner.ApplyHidden()
            Case PermissionType.Disabled
                _owner.ApplyDisabled()
            Case PermissionType.ReadOnly
                _owner.ApplyReadOnly()
            Case Else
                _owner.ApplyFullAccess()
        End Select
    End Sub
    ''' <summary>Clears StatePermissionType before the screen's rules run again.</summary>
    Public Sub ResetState() Implements IControlPermissions.ResetState
        StatePermissionType = PermissionType.None
    End Sub
    Public Sub SetDesignPermissionType(permissionType As PermissionType)
        DesignPermissionType = permissionType
    End Sub
    Public Sub SetModalPermissionType(permissionType As PermissionType)
        ModalPermissionType = permissionType
    End Sub
    Public Sub ResetModalPermissionType()
        ModalPermissionType = PermissionType.None
    End Sub
    ''' <summary>
    ''' A grid's permissions pass this on to each column; on any other control it sets the runtime
    ''' layer.
    ''' </summary>
    Public Overridable Sub SetControlPermissionTypeForAllColumns(permissionType As PermissionType)
        RuntimePermissionType = permissionType
    End Sub
#End Region
End Class
End Namespace
