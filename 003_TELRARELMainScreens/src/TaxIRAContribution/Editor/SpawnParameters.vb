' Holds the two IDs handed to the editor and flags whether either was supplied.
Imports RalnoRo.WinForms.Interfaces
Namespace TaxIRAContribution.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxIRAContributionID As Integer? = Nothing
    Private _TaxReturnID As Integer? = Nothing

    Public Property TaxIRAContributionID As Integer?
        Get
            Return _TaxIRAContributionID
        End Get
        Set
            _TaxIRAContributionID = Value
            ' The flag only ever turns on: setting Nothing later leaves it True.
            ' HasVisibleFilterSpawnCallValue is never set by this class.
            If Value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set
            _TaxReturnID = Value
            If Value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
