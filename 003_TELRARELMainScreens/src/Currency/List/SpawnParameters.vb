' Holds what a caller passes when opening the currencies list: only the two interface flags, which
' the constructor leaves False.
Imports RalnoRo.WinForms.Interfaces


Namespace Currency.List

	Public Class SpawnParameters

		Implements ISpawnParameters


		Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

		Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue


		Public Sub New()

			Me.HasSpawnCallValue = False
			Me.HasVisibleFilterSpawnCallValue = False

		End Sub

	End Class

End Namespace
