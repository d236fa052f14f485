' Carries the record IDs a caller passes when opening the editor, and flags whether any ID was
' actually supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxDependentExpense.Editor
	Public Class SpawnParameters
		Implements ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

		Private _TaxDependentExpenseID As Integer? = Nothing
		Public Property TaxDependentExpenseID() As Integer?
			Get
				Return _TaxDependentExpenseID
			End Get
			Set(value As Integer?)
				_TaxDependentExpenseID = value
				' Only a real value sets the flag. Assigning Nothing later never resets it to
				' False, so the flag stays True for this instance.
				If value.HasValue Then Me.HasSpawnCallValue = True
			End Set
		End Property

		Private _TaxReturnID As Integer? = Nothing
		Public Property TaxReturnID() As Integer?
			Get
				Return _TaxReturnID
			End Get
			Set(value As Integer?)
				_TaxReturnID = value
				' Either ID alone is enough to set the shared flag.
				If value.HasValue Then Me.HasSpawnCallValue = True
			End Set
		End Property

	End Class
End Namespace
