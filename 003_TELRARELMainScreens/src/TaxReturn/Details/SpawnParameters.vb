' Carries the optional tax return ID a screen is opened with, and flags through HasSpawnCallValue
' whether one was supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn.Details
	Public Class SpawnParameters
		Implements ISpawnParameters
		
		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
	
		Public Property TaxReturnID As Integer?
			Get
				Return _TaxReturnID
			End Get
			Set(ByVal Value As Integer?)
				_TaxReturnID = Value
				' Only a non-null value raises the flag; assigning Nothing afterwards leaves it
				' True.
				If Value.HasValue Then HasSpawnCallValue = True
			End Set
		End Property
		Private _TaxReturnID As Integer? = Nothing

	End Class

End Namespace
