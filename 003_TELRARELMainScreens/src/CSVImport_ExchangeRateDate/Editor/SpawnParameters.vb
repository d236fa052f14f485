' Carries the spawn flags the screen framework requires. Both default to False.
Imports RalnoRo.WinForms.Interfaces

Namespace CSVImport_ExchangeRateDate.Editor
	Public Class SpawnParameters
		Implements ISpawnParameters

#Region "Properties"
		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region
	End Class
End Namespace
