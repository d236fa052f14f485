' Holds five read-only flags describing the editor's current situation, set once through the
' constructor.
Namespace TaxExpense_USExpense.Editor
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property ExpenseTypeID_IsNotOther As Boolean
    Public ReadOnly Property HasProformaData As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean


    ''' <summary>
    ''' Values are fixed at construction; a default instance of the structure has every flag False.
    ''' </summary>
    Public Sub New(Add As Boolean, _
                   Edit As Boolean, _
                   ExpenseTypeID_IsNotOther As Boolean, _
                   HasProformaData As Boolean, _
                   TaxReturnStatusID_IsFinal As Boolean)

      Me.Add = Add
      Me.Edit = Edit
      Me.ExpenseTypeID_IsNotOther = ExpenseTypeID_IsNotOther
      Me.HasProformaData = HasProformaData
      Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

  End Structure

End Namespace
