' Carries the IDs passed to the editor when it is opened and records whether any of them was
' actually supplied.
Namespace TaxUnemploymentBenefit.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _TaxReturnID As Integer? = Nothing
        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                ' HasSpawnCallValue only ever goes from False to True here. Setting an ID back to
                ' Nothing leaves the flag True, so the flag means that a value was given at some
                ' point, not that one is present now.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

        Private _TaxUnemploymentBenefitID As Integer? = Nothing
        Public Property TaxUnemploymentBenefitID As Integer?
            Get
                Return _TaxUnemploymentBenefitID
            End Get
            Set(value As Integer?)
                _TaxUnemploymentBenefitID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property
    End Class
End Namespace
