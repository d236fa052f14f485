Imports RalnoRo.WinForms.Interfaces

Namespace TaxAdvanceChildTaxCredit.Editor
''' <summary>
''' Carries the optional IDs handed to the editor when it is spawned. Each ID setter raises
''' HasSpawnCallValue once it receives a value.
''' </summary>
Public Class SpawnParameters
	Implements ISpawnParameters

	Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
	''' <summary>
	''' No setter in this class changes HasVisibleFilterSpawnCallValue, so it stays False unless
	''' assigned directly.
	''' </summary>
	Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

	Private _TaxAdvanceChildTaxCreditID As Integer? = Nothing
	''' <summary>
	''' Any non-null value flags a spawn call. Setting Nothing later never clears the flag.
	''' </summary>
	Public Property [TaxAdvanceChildTaxCreditID] As Integer?
		Set(value As Integer?)
			_TaxAdvanceChildTaxCreditID = value
			If value.HasValue Then HasSpawnCallValue = True
		End Set
		Get
			Return _TaxAdvanceChildTaxCreditID
		End Get
	End Property

	Private _TaxReturnID As Integer? = Nothing
	''' <summary>
	''' Follows the same rule as the credit ID: any value sets HasSpawnCallValue, while Nothing
	''' leaves it as it was.
	''' </summary>
	Public Property [TaxReturnID] As Integer?
		Set(value As Integer?)
			_TaxReturnID = value
			If value.HasValue Then HasSpawnCallValue = True
		End Set
		Get
			Return _TaxReturnID
		End Get
	End Property

End Class
End Namespace
