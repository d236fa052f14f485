Namespace Security
''' <summary>
''' The permission of one control, kept in layers: Design (the baseline set in Fields), the user's
''' right for SecurityGroup, State (the screen's rules), Modal (the screen's edit or lock mode),
''' Dependency and Runtime. The screens set Design as the look a control has until the screen's own
''' rules speak for it, and lift it with a later layer (TaxReturn_Start's inputs, VisibleOnly until
''' the client is chosen; TeamLeave's inputs, ReadOnly until RefreshState runs; a grid's Hidden data
''' columns, until the grid gets a State, Dependency or Runtime permission). So:
''' - the base is the most restrictive of State and Dependency that is set (State speaks once the
'''   screen's rules have run for the control: ResetState clears it to Enabled, and a rule that
'''   then sets None means not offered, hidden); else Runtime, which the data binders set
'''   while they load (ExchangeRateSource.List's grid: Runtime ReadOnly, then Dependency Enabled
'''   once loaded); else Design;
''' - Modal (the edit or lock mode, which the screens set to Enabled while Save is offered and to
'''   None, Disabled or Hidden while it is not) restricts the base and lifts nothing; once set, its
'''   None means not offered (disabled);
''' - the user's right for SecurityGroup caps everything (a denied group hides).
''' A Design Hidden or AccessDenied does not hide a control (442 controls in the screens' Fields get
''' one that no later layer lifts, among them required inputs); on a grid column it does
''' (IsDesignHiding). Once ApplyPermissionType has run, a change of the Design, Modal, Dependency or
''' Runtime layer reaches the control at once (the screens set Save's Modal in
''' Main_RefreshControlPermissions and apply nothing); State changes wait for the screen's
''' RefreshState, which applies them.
''' </summary>
Public Class ControlPermissions : Implements IControlPermissions

    Private ReadOnly _owner As IPermissionOwner

    Public Sub New(Optional owner As IPermissionOwner = Nothing)
        _owner = owner
    End Sub

#Region "Layers"
    Private _designPermissionType As PermissionType
    Private _modalPermissionType As PermissionType
    Private _dependencyPermissionType As PermissionType
    Private _runtimePermissionType As PermissionType
    ' True once ApplyPermissionType has run: later layer changes are pushed at once.
    Private _isApplied As Boolean
    ' True once the screen's rules have run for the control (ResetState).
    Private _isStateSet As Boolean
    ' True once a rule has set StatePermissionType since the last ResetState.
    Private _isStateRuleSet As Boolean
    Private _statePermissionType As PermissionType
    ' True while the screen drives the Modal layer (set since the last ResetModalPermissionType).
    Private _isModalSet As Boolean

    Public Property SecurityGroup As String Implements IControlPermissions.SecurityGroup
    Public Property DesignPermissionType As PermissionType Implements IControlPermissions.DesignPermissionType
        Get
            Return _designPermissionType
        End Get
        Set(value As PermissionType)
            _designPermissionType = value
            Changed()
        End Set
    End Property
    ''' <summary>Set by the screen's RefreshState rules; cleared by ResetState. A rule's None means not offered (hidden).</summary>
    Public Property StatePermissionType As PermissionType Implements IControlPermissions.StatePermissionType
        Get
            Return _statePermissionType
        End Get
        Set(value As PermissionType)
            _statePermissionType = value
            _isStateRuleSet = True
        End Set
    End Property
    ''' <summary>The screen's edit or lock mode, kept apart from StatePermissionType.</summary>
    Public Property ModalPermissionType As PermissionType Implements IControlPermissions.ModalPermissionType
        Get
            Return _modalPermissionType
        End Get
        Set(value As PermissionType)
            _modalPermissionType = value
            _isModalSet = True
            Changed()
        End Set
    End Property
    Public Property DependencyPermissionType As PermissionType Implements IControlPermissions.DependencyPermissionType
        Get
            Return _dependencyPermissionType
        End Get
        Set(value As PermissionType)
            _dependencyPermissionType = value
            Changed()
        End Set
    End Property
    Public Property RuntimePermissionType As PermissionType Implements IControlPermissions.RuntimePermissionType
        Get
            Return _runtimePermissionType
        End Get
        Set(value As PermissionType)
            _runtimePermissionType = value
            Changed()
        End Set
    End Property
    ''' <summary>True where a Design Hidden or AccessDenied hides (grid columns).</summary>
    Friend Property IsDesignHiding As Boolean
    ''' <summary>A grid column's grid: the grid's State, Dependency or Runtime also lifts the column's Design.</summary>
    Friend Property Parent As ControlPermissions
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
            Dim current As PermissionType = LaterPermissionType()
            If current = PermissionType.None Then current = RuntimePermissionType
            If current = PermissionType.None Then
                current = DesignPermissionType
                If Not IsDesignHiding AndAlso (current = PermissionType.Hidden OrElse current = PermissionType.AccessDenied) Then current = PermissionType.None
                If Parent IsNot Nothing AndAlso (Parent.LaterPermissionType() <> PermissionType.None OrElse Parent.RuntimePermissionType <> PermissionType.None) Then current = PermissionType.None
            End If
            If current = PermissionType.None Then current = PermissionType.Enabled
            ' A grid column goes no further than its grid's State or Dependency (All Projects: the
            ' grid's Modal after loading makes its edit button Modal, which opens on double-click).
            If Parent IsNot Nothing Then
                Dim parentLater As PermissionType = Parent.LaterPermissionType()
                If parentLater <> PermissionType.None AndAlso parentLater < current Then current = parentLater
            End If
            Dim modal As PermissionType = If(_isModalSet AndAlso ModalPermissionType = PermissionType.None, PermissionType.Disabled, ModalPermissionType)
            For Each layer In {modal, SecurityPermissionType}
                If layer <> PermissionType.None AndAlso layer < current Then
                    current = layer
                End If
            Next
            Return current
        End Get
    End Property
    ''' <summary>The most restrictive of State and Dependency that is set; None when none is.</summary>
    Private Function LaterPermissionType() As PermissionType
        Dim later As PermissionType = PermissionType.None
        Dim state As PermissionType = StatePermissionType
        If _isStateSet AndAlso state = PermissionType.None Then state = If(_isStateRuleSet, PermissionType.Hidden, PermissionType.Enabled)
        For Each layer In {state, DependencyPermissionType}
            If layer <> PermissionType.None AndAlso (later = PermissionType.None OrElse layer < later) Then later = layer
        Next
        Return later
    End Function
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
        _isApplied = True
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
    ''' <summary>Pushes a layer change once the control has been applied.</summary>
    Private Sub Changed()
        If _isApplied Then ApplyPermissionType()
    End Sub
    ''' <summary>Clears StatePermissionType before the screen's rules run again; from then on the state layer speaks for the control.</summary>
    Public Sub ResetState() Implements IControlPermissions.ResetState
        _statePermissionType = PermissionType.None
        _isStateSet = True
        _isStateRuleSet = False
    End Sub
    Public Sub SetDesignPermissionType(permissionType As PermissionType)
        DesignPermissionType = permissionType
    End Sub
    Public Sub SetModalPermissionType(permissionType As PermissionType)
        ModalPermissionType = permissionType
    End Sub
    Public Sub ResetModalPermissionType()
        _modalPermissionType = PermissionType.None
        _isModalSet = False
        Changed()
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
