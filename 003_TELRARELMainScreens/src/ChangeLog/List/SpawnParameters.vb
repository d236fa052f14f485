' Carries the values passed when the change log list screen is spawned, plus two flags telling
' whether any such value was supplied. The flags are plain settable properties, but the
' TaxReturnID setter also raises both whenever it receives a value.
Namespace ChangeLog.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Both flags start False, meaning no spawn value was given.
    ''' </summary>
    Private _HasSpawnCallValue As Boolean = False
    Private _HasVisibleFilterSpawnCallValue As Boolean = False

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Get
            Return _HasSpawnCallValue
        End Get
        Set
            _HasSpawnCallValue = Value
        End Set
    End Property

    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
        Set
            _HasVisibleFilterSpawnCallValue = Value
        End Set
    End Property

#Region "Spawn Parameters"
    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            _TaxReturnID = value
            ' Nothing never lowers a flag: setting 42 and then Nothing leaves TaxReturnID empty
            ' while both flags stay True.
            If value IsNot Nothing AndAlso value.HasValue Then
                HasSpawnCallValue = True
            End If
            If value IsNot Nothing AndAlso value.HasValue Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property

#End Region

End Class
End Namespace
