' Holds six boolean flags describing the editor's situation, fixed at construction because every
' property is read-only. The constructor takes them in the same order the properties are declared,
' so positional callers must keep that order. As a structure, a default State has every flag
' False.
Option Explicit On
Option Infer On
Option Strict On

Namespace TaxReturn_AlimonyPaid.Editor

Public Structure State

    Public Sub New(ByVal Add As Boolean, ByVal AlimonyPaidYNAnswerID_IsNotYes As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxAlimony_Paid As Boolean, ByVal IsNotValidNationality As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)

        Me.Add = Add
        Me.AlimonyPaidYNAnswerID_IsNotYes = AlimonyPaidYNAnswerID_IsNotYes
        Me.Edit = Edit
        Me.HasNoTaxAlimony_Paid = HasNoTaxAlimony_Paid
        Me.IsNotValidNationality = IsNotValidNationality
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal

    End Sub

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property AlimonyPaidYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoTaxAlimony_Paid As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

End Structure
End Namespace
