Namespace TaxSelfEmploymentExpense_NonUS.Editor

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property ExpenseTypeID_IsNotOther As Boolean
    Public ReadOnly Property HasProformaData As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal ExpenseTypeID_IsNotOther As Boolean, ByVal HasProformaData As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
      _Add = Add
      _Edit = Edit
      _ExpenseTypeID_IsNotOther = ExpenseTypeID_IsNotOther
      _HasProformaData = HasProformaData
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

  End Structure

End Namespace
