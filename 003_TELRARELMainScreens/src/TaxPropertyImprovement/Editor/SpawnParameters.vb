' Carries the record IDs handed to the editor when another screen opens it, raising
' HasSpawnCallValue whenever an ID is supplied.
Namespace TaxPropertyImprovement.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region " ISpawnParameters "

        Public Property HasSpawnCallValue As Boolean = False _
            Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Nothing in this class changes it, so it stays False unless set directly.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False _
            Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region

#Region " Scoped Variables "

        Private _TaxPropertyID As Integer? = Nothing
        Public Property TaxPropertyID As Integer?
            Get
                Return _TaxPropertyID
            End Get
            Set(value As Integer?)
                _TaxPropertyID = value
                ' The flag only ever moves to True here. Setting an ID back to Nothing leaves it
                ' True, so it records that some ID was passed, not that one is still set.
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

        Private _TaxPropertyImprovementID As Integer? = Nothing
        Public Property TaxPropertyImprovementID As Integer?
            Get
                Return _TaxPropertyImprovementID
            End Get
            Set(value As Integer?)
                _TaxPropertyImprovementID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

#End Region

    End Class

End Namespace
