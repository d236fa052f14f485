' Immutable value telling whether the editor adds or edits and whether the tax return is final,
' all set at construction.
Namespace TaxAdvanceChildTaxCredit.Editor
'Editor Windows use Structure
Public Structure State
	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property Edit As Boolean
	Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

	Public Sub New(Add As Boolean, Edit As Boolean, TaxReturnStatusID_IsFinal As Boolean)
		Me.Add = Add
		Me.Edit = Edit
		Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
	End Sub

End Structure
End Namespace
