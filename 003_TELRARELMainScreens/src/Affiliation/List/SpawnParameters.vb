' Spawn options for this list screen: both flags start False and are not set here, so the screen
' opens with no spawn values.
Imports RalnoRo.WinForms.Interfaces

Namespace Affiliation.List
	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

	End Class

End Namespace
