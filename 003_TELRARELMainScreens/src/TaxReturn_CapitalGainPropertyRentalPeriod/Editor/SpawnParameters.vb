' Carries the values another screen passes when it opens this editor; a non-null TaxReturnID marks
' the spawn as carrying a call value.
Imports RalnoRo.WinForms.Interfaces


Namespace TaxReturn_CapitalGainPropertyRentalPeriod.Editor
Public Class SpawnParameters
	Implements ISpawnParameters
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    'Param 1
    Private _TaxReturnID As Int32? = Nothing
    Public Property TaxReturnID As Int32?
        Get
            Return _TaxReturnID
        End Get
        Set(ByVal value As Int32?)
            _TaxReturnID = value
            ' This setter only raises the flag, so assigning Nothing afterwards leaves
            ' HasSpawnCallValue True.
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
