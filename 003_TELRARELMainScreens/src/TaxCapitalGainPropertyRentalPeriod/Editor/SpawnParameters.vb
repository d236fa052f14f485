' Carries the IDs given when the editor is opened. Each setter raises HasSpawnCallValue when it
' receives a non-null value. On its first call, RefreshControls copies the rental period ID, and
' for a new period also the property ID and the return ID.
Option Explicit On
Option Strict On

Namespace TaxCapitalGainPropertyRentalPeriod.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Only the setters below change this, and only to True. Setting a value back to Nothing does
    ''' not clear it.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Nothing in this class sets this, so it stays False unless other code assigns it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    ' ---REF:FPKD_SPAWNPARAMETER_NULLABLES
    Private _TaxCapitalGainPropertyID As Integer? = Nothing
    Public Property TaxCapitalGainPropertyID As Integer?
        Get
            Return _TaxCapitalGainPropertyID
        End Get
        Set(value As Integer?)
            _TaxCapitalGainPropertyID = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
                ' ---REF:SPAWNPARAMETERS_HAS_VISIBLE_FILTER_SPAWN_CALL_VALUE
            End If
        End Set
    End Property
    Private _TaxCapitalGainPropertyRentalPeriodID As Integer? = Nothing
    Public Property TaxCapitalGainPropertyRentalPeriodID As Integer?
        Get
            Return _TaxCapitalGainPropertyRentalPeriodID
        End Get
        Set(value As Integer?)
            _TaxCapitalGainPropertyRentalPeriodID = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
                ' ---REF:SPAWNPARAMETERS_HAS_VISIBLE_FILTER_SPAWN_CALL_VALUE
            End If
        End Set
    End Property
    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            _TaxReturnID = value
            If value IsNot Nothing Then
                HasSpawnCallValue = True
                ' ---REF:SPAWNPARAMETERS_HAS_VISIBLE_FILTER_SPAWN_CALL_VALUE
            End If
        End Set
    End Property

End Class
End Namespace
