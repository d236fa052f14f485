' Carries the spawn flags for the service line list screen. The constructor sets both flags to
' False, so a new instance starts with no spawn call value and no visible filter value.
Imports RalnoRo.WinForms.Interfaces

Namespace ServiceLine.List
  Public Class SpawnParameters
    Implements ISpawnParameters

#Region "Spawn Parameters"

    Public Sub New()

      HasSpawnCallValue = False
      HasVisibleFilterSpawnCallValue = False

    End Sub

    Public Property HasSpawnCallValue As Boolean _
      Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean _
      Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

#End Region
  End Class
End Namespace
