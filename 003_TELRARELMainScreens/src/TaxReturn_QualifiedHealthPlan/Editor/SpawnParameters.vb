Namespace TaxReturn_QualifiedHealthPlan.Editor

  ''' <summary>
  ''' Carries a TaxReturnID plus two flags; HasVisibleFilterSpawnCallValue keeps its False default
  ''' because nothing in this class assigns it.
  ''' </summary>
  Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxReturnID As Integer? = Nothing
    ''' <summary>
    ''' Any non-null ID sets HasSpawnCallValue, and setting Nothing afterwards leaves it True.
    ''' </summary>
    Public Property TaxReturnID As Integer?
      Get
        Return _TaxReturnID
      End Get
      Set(value As Integer?)
        ' The ID is stored before the flag check, so assigning 5 and then Nothing leaves
        ' TaxReturnID as Nothing while HasSpawnCallValue stays True.
        _TaxReturnID = value
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

  End Class

End Namespace
