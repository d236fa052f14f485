' Holds the values a caller passes when opening the client selector. HasSpawnCallValue becomes
' True once a client ID, or an active flag of True, is assigned.
Namespace Client.Selector
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Private _ClientID As Integer?
    Private _Main_IsActive As Boolean?

    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False
        _ClientID = Nothing
        _Main_IsActive = False
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


    Public Property ClientID As Integer?
        Get
            Return _ClientID
        End Get
        Set(value As Integer?)
            _ClientID = value
            ' Assigning Nothing leaves the flag as it was, and these setters never clear it, so
            ' one earlier assignment keeps it True.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Public Property Main_IsActive As Boolean?
        Get
            Return _Main_IsActive
        End Get
        Set(value As Boolean?)
            _Main_IsActive = value
            If value.HasValue Then
                ' False is stored but does not raise HasSpawnCallValue; only True counts as a
                ' spawn value.
                If value Then
                    HasSpawnCallValue = True
                End If
            End If
        End Set
    End Property

End Class
End Namespace
