' Immutable value holding five flags: add or edit mode, whether the expense type is not Other,
' whether proforma data exists, and whether the tax return is final. All five are set only through
' its constructor.
Option Infer Off
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms

Namespace TaxExpense_NonUSExpense.Editor
Public Structure State
	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property Edit As Boolean
	Public ReadOnly Property ExpenseTypeID_IsNotOther As Boolean
	Public ReadOnly Property HasProformaData As Boolean
	Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

	Public Sub New(Add As Boolean, Edit As Boolean, ExpenseTypeID_IsNotOther As Boolean, HasProformaData As Boolean, TaxReturnStatusID_IsFinal As Boolean)
		Me.Add = Add
		Me.Edit = Edit
		Me.ExpenseTypeID_IsNotOther = ExpenseTypeID_IsNotOther
		Me.HasProformaData = HasProformaData
		Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
	End Sub
End Structure
End Namespace
