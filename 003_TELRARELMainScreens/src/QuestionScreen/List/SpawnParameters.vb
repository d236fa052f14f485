' Carries the two spawn-call flags the ISpawnParameters contract needs for the question list
' screen, each False until set.
Imports RalnoRo.WinForms.Interfaces

Namespace QuestionScreen.List
Public Class SpawnParameters
   Implements ISpawnParameters

   Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
   Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
