Imports RalnoRo.WinForms.Interfaces

Namespace ProjectEfficiency.Editor
Public Class SpawnParameters
	Implements ISpawnParameters

	''' <summary>
	''' Starts False and becomes True once a non-null ProjectEfficiencyID is assigned.
	''' </summary>
	Public Property HasSpawnCallValue() As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
	''' <summary>
	''' No code in this class sets this flag, so it stays False unless a caller assigns it.
	''' </summary>
	Public Property HasVisibleFilterSpawnCallValue() As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	''' <summary>
	''' Nothing means no ID was given; writing through the property, not this field, keeps
	''' HasSpawnCallValue updated.
	''' </summary>
	Private _ProjectEfficiencyID As Integer? = Nothing
	Public Property ProjectEfficiencyID() As Integer?
		Get
			Return _ProjectEfficiencyID
		End Get
		Set(value As Integer?)
			_ProjectEfficiencyID = value
			' Only a non-null ID sets HasSpawnCallValue, and setting Nothing afterwards never
			' clears it.
			If value.HasValue Then HasSpawnCallValue = True
		End Set
	End Property

End Class
End Namespace
