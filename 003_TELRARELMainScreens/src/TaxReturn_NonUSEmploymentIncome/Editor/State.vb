' An immutable snapshot of three screen conditions that BusinessLogic turns into AccessDenied on
' the add button, the grid and the grid's edit column.
Namespace TaxReturn_NonUSEmploymentIncome.Editor
Public Structure State

#Region " Properties "
	Public ReadOnly Property HasNoTaxEmployment As Boolean
	Public ReadOnly Property IsNotValidNationality As Boolean
	Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
#End Region

#Region " Constructor "
	Public Sub New(HasNoTaxEmployment As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
		Me.HasNoTaxEmployment = HasNoTaxEmployment
		Me.IsNotValidNationality = IsNotValidNationality
		Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
	End Sub

#End Region

End Structure
End Namespace
