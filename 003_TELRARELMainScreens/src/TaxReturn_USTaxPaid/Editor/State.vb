' Holds a read-only set of flags for the editor: add or edit mode, missing IRS or state payments,
' the three yes/no answers not being yes, an invalid nationality, and a final return status.
' Values are fixed when the structure is built.
Imports RalnoRo.WinForms.Data
Namespace TaxReturn_USTaxPaid.Editor

	Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property HasNoTaxPayment_IRS As Boolean
		Public ReadOnly Property HasNoTaxPayment_USState As Boolean
		Public ReadOnly Property IRSYNAnswerID_IsNotYes As Boolean
		Public ReadOnly Property IsNotValidNationality As Boolean
		Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
		Public ReadOnly Property USStateTaxYNAnswerID_IsNotYes As Boolean
		Public ReadOnly Property USTaxYNAnswerID_IsNotYes As Boolean

		''' <summary>
		''' Every parameter is a Boolean passed by position, so swapping two arguments compiles
		''' without error but sets the wrong flags.
		''' </summary>
		Public Sub New(Add As Boolean, Edit As Boolean, HasNoTaxPayment_IRS As Boolean, HasNoTaxPayment_USState As Boolean, IRSYNAnswerID_IsNotYes As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean, USStateTaxYNAnswerID_IsNotYes As Boolean, USTaxYNAnswerID_IsNotYes As Boolean)
			Me.Add = Add
			Me.Edit = Edit
			Me.HasNoTaxPayment_IRS = HasNoTaxPayment_IRS
			Me.HasNoTaxPayment_USState = HasNoTaxPayment_USState
			Me.IRSYNAnswerID_IsNotYes = IRSYNAnswerID_IsNotYes
			Me.IsNotValidNationality = IsNotValidNationality
			Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
			Me.USStateTaxYNAnswerID_IsNotYes = USStateTaxYNAnswerID_IsNotYes
			Me.USTaxYNAnswerID_IsNotYes = USTaxYNAnswerID_IsNotYes
		End Sub
	End Structure

End Namespace
