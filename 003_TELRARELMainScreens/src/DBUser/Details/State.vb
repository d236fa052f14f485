' Holds the screen's mode flags: add or edit, not a leave approver, and client user role. The
' constructor sets them once and they cannot change afterwards.
Namespace DBUser.Details
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property IsNotLeaveApprover As Boolean
        Public ReadOnly Property UserRoleID_IsClient As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean, IsNotLeaveApprover As Boolean, UserRoleID_IsClient As Boolean)
            _Add = Add
            _Edit = Edit
            _IsNotLeaveApprover = IsNotLeaveApprover
            _UserRoleID_IsClient = UserRoleID_IsClient
        End Sub
    End Structure


End Namespace
