' Spawn parameters for the list screen; the constructor sets both call flags to False, so a new
' instance reports no spawn call values until set.
Imports RalnoRo.WinForms.Interfaces

Namespace Project_Fileholder.List

	Public Class SpawnParameters : Implements ISpawnParameters

		Public Sub New()

			HasSpawnCallValue = False

			HasVisibleFilterSpawnCallValue = False

		End Sub

		Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

		Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	End Class

End Namespace
