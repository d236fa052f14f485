Namespace TaxAuthority.List

  ''' <summary>
  ''' Values the calling screen passes in. Setting any of them raises HasSpawnCallValue, which
  ''' tells the screen it was opened for a given record.
  ''' </summary>
  Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  End Class

End Namespace
