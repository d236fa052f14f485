' Carries the ids an editor is opened with and records whether any of them was given.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxInterest_US.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxInterestID As Integer? = Nothing
    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxInterestID As Integer?
        Get
            Return _TaxInterestID
        End Get
        Set(ByVal value As Integer?)
            _TaxInterestID = value
            ' Only a value sets the flag; assigning Nothing later leaves HasSpawnCallValue True.
            ' Neither setter touches HasVisibleFilterSpawnCallValue.
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(ByVal value As Integer?)
            _TaxReturnID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
