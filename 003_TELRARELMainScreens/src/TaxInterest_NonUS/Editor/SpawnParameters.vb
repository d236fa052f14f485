' Carries optional key values for a tax interest record and a tax return, and marks itself as
' carrying a spawn value as soon as either key is given one.
Namespace TaxInterest_NonUS.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' The key setters below only ever raise this flag: assigning Nothing to a key later does not
    ''' set it back to False.
    ''' </summary>
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#Region "ModelKeyFields"
    Private _TaxInterestID As Integer? = Nothing
    Private _TaxReturnID As Integer? = Nothing

#Region "Properties"
    Public Property TaxInterestID As Integer?
        Get
            Return _TaxInterestID
        End Get
        Set(value As Integer?)
            _TaxInterestID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            ' This follows the same rule as TaxInterestID, so either key alone is enough to raise
            ' the flag.
            _TaxReturnID = value
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

#End Region
#End Region

End Class
End Namespace
