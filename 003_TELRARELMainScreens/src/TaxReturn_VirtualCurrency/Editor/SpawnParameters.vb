Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_VirtualCurrency.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    ''' <summary>
    ''' Starts False; within this class, only the TaxReturnID setter raises it.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' No code in this class sets this flag.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Any non-null value sets HasSpawnCallValue. Setting Nothing afterwards leaves it True.
    ''' </summary>
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set
            _TaxReturnID = Value
            If Value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property
    ''' <summary>
    ''' Backing field; assigning it directly bypasses the HasSpawnCallValue update in the setter.
    ''' </summary>
    Dim _TaxReturnID As Integer?

End Class
End Namespace
