Namespace TaxReturn_DependentExpense.Editor
''' <summary>
''' Snapshot of flags describing the screen's mode; values are set only through the constructor, and
''' a default State has every flag False.
''' </summary>
Public Structure State
    ReadOnly Property Add As Boolean
    ReadOnly Property DependentExpenseYNAnswerID_IsNotYes As Boolean
    ReadOnly Property Edit As Boolean
    ReadOnly Property HasNoTaxDependentExpense As Boolean
    ReadOnly Property IsNotValidNationality As Boolean
    ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    ''' <summary>
    ''' Create a new State structure
    ''' </summary>
    ''' <param name="Add">Screen is in ADD state when TRUE (All required data has been captured)</param>
    ''' <param name="Edit">Screen is in EDIT state when TRUE (All required data has been captured)</param>
    Public Sub New(Add As Boolean, DependentExpenseYNAnswerID_IsNotYes As Boolean, Edit As Boolean, HasNoTaxDependentExpense As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
        ' ReadOnly auto-properties can be assigned only here, through their hidden backing fields.
        Me._Add = Add
        Me._DependentExpenseYNAnswerID_IsNotYes = DependentExpenseYNAnswerID_IsNotYes
        Me._Edit = Edit
        Me._HasNoTaxDependentExpense = HasNoTaxDependentExpense
        Me._IsNotValidNationality = IsNotValidNationality
        Me._TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

End Structure
End Namespace
