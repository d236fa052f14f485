Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_LifeInsurance.Editor

Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

  Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _TaxReturnID As Integer? = Nothing
  Property TaxReturnID As Integer?
    Get
      Return _TaxReturnID
    End Get
    Set(value As Integer?)
      _TaxReturnID = value
      If value.HasValue Then HasSpawnCallValue = True
    End Set
  End Property

End Class

End Namespace
