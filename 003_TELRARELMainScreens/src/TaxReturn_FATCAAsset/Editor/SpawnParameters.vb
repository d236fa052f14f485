' Holds a tax return ID handed to the screen, together with two flags exposed through
' ISpawnParameters.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_FATCAAsset.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Private _HasSpawnCallValue As Boolean = False

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Get
            Return _HasSpawnCallValue
        End Get
        Set(ByVal value As Boolean)
            _HasSpawnCallValue = value
        End Set
    End Property


    ''' <summary>
    ''' Nothing in this class changes this flag, so it stays False until set from outside.
    ''' </summary>
    Private _HasVisibleFilterSpawnCallValue As Boolean = False

    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
        Set(ByVal value As Boolean)
            _HasVisibleFilterSpawnCallValue = value
        End Set
    End Property

    Private _TaxReturnID As Integer? = Nothing

    ''' <summary>
    ''' Setting a non-null ID also sets HasSpawnCallValue, so callers need not set the flag
    ''' themselves.
    ''' </summary>
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(ByVal value As Integer?)
            _TaxReturnID = value
            ' Assigning Nothing later leaves HasSpawnCallValue True, because this setter only ever
            ' turns the flag on.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
