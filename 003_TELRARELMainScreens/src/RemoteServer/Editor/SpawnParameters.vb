Imports RalnoRo.WinForms.Interfaces

Namespace RemoteServer.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _RemoteServerID As Integer? = Nothing
    ''' <summary>
    ''' Nothing opens the editor for a new remote server; a value opens that server.
    ''' </summary>
    Public Property RemoteServerID As Integer?
        Get
            Return _RemoteServerID
        End Get
        Set(value As Integer?)
            _RemoteServerID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
