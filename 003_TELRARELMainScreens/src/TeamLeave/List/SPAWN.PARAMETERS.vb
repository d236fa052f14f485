' Carries the optional leave year and team member values for opening the team leave list. It
' reports through ISpawnParameters whether any were supplied. Setting either property to a
' non-Nothing value turns on both flags.
Namespace TeamLeave.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region "ISpawnParameters"
    ''' <summary>
    ''' Both flags start as False, so an instance with no properties set reports that no spawn
    ''' values were given.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region

#Region "Spawn Parameters"
    Private _LeaveYear As System.Nullable(Of Integer)
    Public Property LeaveYear() As System.Nullable(Of Integer)
        Get
            Return _LeaveYear
        End Get
        Set(value As System.Nullable(Of Integer))
            _LeaveYear = value
            ' Assigning Nothing stores Nothing but leaves the flags unchanged. If a value was set
            ' earlier, both flags stay True.
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
            If value IsNot Nothing Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

    Private _TeamMemberUID As System.Nullable(Of Integer)
    Public Property TeamMemberUID() As System.Nullable(Of Integer)
        Get
            Return _TeamMemberUID
        End Get
        Set(value As System.Nullable(Of Integer))
            ' This follows the same rule as LeaveYear. For example, setting TeamMemberUID to 5
            ' sets both flags True even when LeaveYear is Nothing.
            _TeamMemberUID = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
            End If
            If value IsNot Nothing Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property
#End Region

End Class
End Namespace
