Imports RalnoRo.WinForms.Interfaces

Namespace TaxCapitalGainProperty.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

        Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _TaxCapitalGainPropertyID As Integer? = Nothing
        Private _TaxReturnID As Integer? = Nothing

        Public Property TaxCapitalGainPropertyID() As Integer?
            Get
                Return _TaxCapitalGainPropertyID
            End Get
            Set(ByVal value As Integer?)
                _TaxCapitalGainPropertyID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Public Property TaxReturnID() As Integer?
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
