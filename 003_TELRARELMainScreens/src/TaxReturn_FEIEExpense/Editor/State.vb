Namespace TaxReturn_FEIEExpense.Editor

''' <summary>
''' An understanding of the manner in which state data can be manipulated or updated should be attained before
''' making any changes to properties here.
''' </summary>
Public Structure State

    ''' <summary>
    ''' State is immutable: every flag is set here, so a change means building a new State. The
    ''' default structure value has all flags False.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, FEIEExpenseYNAnswerID_IsNotYes As Boolean, HasNoTaxExpense_FEIE As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.FEIEExpenseYNAnswerID_IsNotYes = FEIEExpenseYNAnswerID_IsNotYes
        Me.HasNoTaxExpense_FEIE = HasNoTaxExpense_FEIE
        Me.IsNotValidNationality = IsNotValidNationality
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal

    End Sub

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property FEIEExpenseYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property HasNoTaxExpense_FEIE As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

End Structure
End Namespace
