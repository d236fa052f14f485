Imports RalnoRo.WinForms.Interfaces

Namespace JobTitleGroup.List
	''' <summary>
	''' Both flags are False until a caller sets them.
	''' </summary>
	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False

		Public Property HasVisibleFilterSpawnCallValue As Boolean = False

	End Class

End Namespace
