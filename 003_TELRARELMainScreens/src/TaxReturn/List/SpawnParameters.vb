' Carries an optional client ID into the tax-return list screen; giving it a value raises both
' spawn flags exposed through ISpawnParameters.
Namespace TaxReturn.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ClientID As System.Nullable(Of Integer) = Nothing
    Public Property ClientID As System.Nullable(Of Integer)
        Get
            Return Me._ClientID
        End Get
        Set(value As System.Nullable(Of Integer))
            Me._ClientID = value
            ' Assigning Nothing leaves both flags unchanged, so once raised they stay True.
            If value.HasValue Then Me.HasSpawnCallValue = True
            If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
