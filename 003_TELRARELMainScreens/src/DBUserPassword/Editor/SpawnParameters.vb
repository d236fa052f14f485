Imports RalnoRo.WinForms.Interfaces

Namespace DBUserPassword.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' The DBUserID setter turns this on when it is given a value.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _DBUserID As Integer? = Nothing
    ''' <summary>
    ''' The user whose password changes: the one signed in.
    ''' </summary>
    Public Property DBUserID As Integer?
        Get
            Return _DBUserID
        End Get
        Set
            _DBUserID = Value
            ' Only a value turns the flag on, and assigning Nothing leaves it as it was. Setting 5
            ' and then Nothing ends with DBUserID Nothing and HasSpawnCallValue still True.
            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
