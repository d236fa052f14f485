' Carries the values passed when the editor is opened. Giving TaxReturnID a value sets
' HasSpawnCallValue.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_LastTaxFileYear.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            _TaxReturnID = value
            ' Setting TaxReturnID to Nothing afterwards does not reset the flag.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
