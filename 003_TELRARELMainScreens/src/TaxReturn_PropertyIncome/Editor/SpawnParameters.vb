' Carries values passed from the screen that opens the property income editor. Setting TaxReturnID
' to a value flags that a spawn value was supplied.
Imports RalnoRo

Namespace TaxReturn_PropertyIncome.Editor
#Region "Spawn Parameters Class"
	Public Class SpawnParameters
		Implements WinForms.Interfaces.ISpawnParameters

		Public Property HasSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

#Region "Properties from calling screen"

		Private _TaxReturnID As Integer?
		Public Property TaxReturnID As Integer?
			Get
				Return _TaxReturnID
			End Get
			Set(value As Integer?)
				_TaxReturnID = value
				' Assigning Nothing leaves HasSpawnCallValue unchanged, so once True it stays
				' True.
				If value.HasValue Then HasSpawnCallValue = True
			End Set
		End Property

#End Region

	End Class
#End Region
End Namespace
