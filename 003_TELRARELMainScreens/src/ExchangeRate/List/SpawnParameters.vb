' Carries spawn parameters for the exchange-rate list; giving LastUpdatedDateFrom a value turns on
' both HasSpawnCallValue and HasVisibleFilterSpawnCallValue.
Option Explicit On
Namespace ExchangeRate.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _LastUpdatedDateFrom As System.DateTime? = Nothing
    Public Property LastUpdatedDateFrom As System.DateTime?
        Get
            Return _LastUpdatedDateFrom
        End Get
        Set(value As System.DateTime?)
            _LastUpdatedDateFrom = value
            ' Assigning Nothing stores Nothing but leaves both flags unchanged, so once a flag is
            ' True it stays True.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
            If value.HasValue Then
                HasVisibleFilterSpawnCallValue = True
            End If
        End Set
    End Property
End Class
End Namespace
