' Holds two optional identifiers and sets HasSpawnCallValue as soon as either one receives a
' value.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxCharityContribution.Editor

  Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue() As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Neither setter below touches this flag.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue() As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxCharityContributionID As Integer? = Nothing
    Private _TaxReturnID As Integer? = Nothing

    Public Property TaxCharityContributionID() As Integer?
      Get
        Return _TaxCharityContributionID
      End Get
      Set(value As Integer?)
        _TaxCharityContributionID = value
        ' Assigning Nothing afterwards leaves the flag True, so it records that any identifier was
        ' ever supplied.
        If value.HasValue Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property

    Public Property TaxReturnID() As Integer?
      Get
        Return _TaxReturnID
      End Get
      Set(value As Integer?)
        _TaxReturnID = value
        If value.HasValue Then
          HasSpawnCallValue = True
        End If
      End Set
    End Property

  End Class

End Namespace
