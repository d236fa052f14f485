' Read-only snapshot of four editor flags: Add, Edit, TaxReturnStatusID_IsFinal and
' VersionNo_LessThan3, all set once through the constructor. A default State has every flag False.
Option Explicit On
Option Infer Off
Option Strict On

Namespace TaxReturn_IRSConsent2.Editor
Public Structure State
	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property Edit As Boolean
	Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
	Public ReadOnly Property VersionNo_LessThan3 As Boolean

	Public Sub New(Add As Boolean, Edit As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNo_LessThan3 As Boolean)
		Me.Add = Add
		Me.Edit = Edit
		Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
		Me.VersionNo_LessThan3 = VersionNo_LessThan3
	End Sub
End Structure
End Namespace
