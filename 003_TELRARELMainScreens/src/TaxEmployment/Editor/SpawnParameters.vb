' Carries the optional IDs handed to the editor when it is opened, together with a flag that
' records whether any of them was given. Setting any of the three IDs to a value turns
' HasSpawnCallValue on.
Namespace TaxEmployment.Editor
  Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property TaxEmployerID As Integer?
      Get
        Return _TaxEmployerID
      End Get
      Set(value As Integer?)
        _TaxEmployerID = value
        ' Setting Nothing leaves the flag unchanged; these setters never turn it back off.
        If value IsNot Nothing Then HasSpawnCallValue = True
      End Set
    End Property
    Private _TaxEmployerID As Integer? = Nothing

    Public Property TaxEmploymentID As Integer?
      Get
        Return _TaxEmploymentID
      End Get
      Set(value As Integer?)
        _TaxEmploymentID = value
        If value IsNot Nothing Then HasSpawnCallValue = True
      End Set
    End Property
    Private _TaxEmploymentID As Integer? = Nothing

    Public Property TaxReturnID As Integer?
      Get
        Return _TaxReturnID
      End Get
      Set(value As Integer?)
        _TaxReturnID = value
        If value IsNot Nothing Then HasSpawnCallValue = True
      End Set
    End Property
    Private _TaxReturnID As Integer? = Nothing

  End Class
End Namespace
