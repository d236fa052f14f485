' Holds two flags, exposed through ISpawnParameters, that record whether a spawn call value and a
' visible-filter spawn call value are present. Both start False in the constructor, and each
' property simply reads or writes its backing field with no checks.
Namespace QualityDesc.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region " Constuctor "

    ''' <summary>
    ''' A new instance stays in the no-value state until a caller sets either flag.
    ''' </summary>
    Public Sub New()
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False
    End Sub

#End Region

#Region " Properties "

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Get
            Return Me._HasSpawnCallValue
        End Get
        Set(ByVal value As Boolean)
            Me._HasSpawnCallValue = value
        End Set
    End Property

    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Get
            Return Me._HasVisibleFilterSpawnCallValue
        End Get
        Set(ByVal value As Boolean)
            Me._HasVisibleFilterSpawnCallValue = value
        End Set
    End Property

    Private _HasSpawnCallValue As Boolean
    Private _HasVisibleFilterSpawnCallValue As Boolean

#End Region

End Class
End Namespace
