Imports WFI = RalnoRo.WinForms.Interfaces

Namespace TaxReturn_TermsConsent.Editor
''' <summary>
''' Spawn parameters for TaxReturn_TermsConsent.Editor.Integer
''' </summary>
''' <remarks>
''' HasVisibleFilterSpawn not relevant as set implicitly.
''' If TaxReturnID is Nothing then screen is in add mode if used by external spawn call.
''' </remarks>
Public Class SpawnParameters
    Implements WFI.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements WFI.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements WFI.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxReturnID As Integer? = Nothing
    ''' <remarks>If Nothing then standalone default - not spawned by external call, otherwise acts like a spawn.</remarks>
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            _TaxReturnID = value
            ' Setting a value marks the screen as spawned. Setting Nothing later does not reset
            ' HasSpawnCallValue, so once True it stays True.
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
