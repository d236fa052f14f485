' Carries the values a caller passes when opening the editor, along with flags that say whether
' any such value was supplied.
Namespace TaxReturn_NonUSEmployerPension.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Private _HasSpawnCallValue As Boolean = False
    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Get
            return _HasSpawnCallValue
        End Get
        Set
            _HasSpawnCallValue = Value
        End Set
    End Property    

    ''' <summary>
    ''' This flag changes only through its own setter; no other property here sets it.
    ''' </summary>
    Private _HasVisibleFilterSpawnCallValue As Boolean = False
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Get
            return _HasVisibleFilterSpawnCallValue
        End Get
        Set
            _HasVisibleFilterSpawnCallValue = Value
        End Set
    End Property

    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(Value As Integer?)
            _TaxReturnID = Value
            ' Assigning a TaxReturnID raises HasSpawnCallValue, but assigning Nothing never lowers
            ' it, so once True the flag stays True unless it is set directly.
            If Value.HasValue Then
                _HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
