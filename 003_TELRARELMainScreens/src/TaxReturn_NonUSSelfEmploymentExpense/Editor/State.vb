' Holds the four flags that BusinessLogic.GetState derives from the fields and that the refresh
' methods use to deny controls.
Namespace TaxReturn_NonUSSelfEmploymentExpense.Editor
    Public Structure State
        Public ReadOnly Property HasNoProformaData As Boolean
        Public ReadOnly Property HasNoTaxSelfEmploymentExpense_NonUS As Boolean
        Public ReadOnly Property IsNotValidNationality As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

        ''' <summary>
        ''' GetState passes its arguments by position, so this parameter order must stay in step
        ''' with it.
        ''' </summary>
        Public Sub New(HasNoProformaData As Boolean, HasNoTaxSelfEmploymentExpense_NonUS As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
            Me.HasNoProformaData = HasNoProformaData
            Me.HasNoTaxSelfEmploymentExpense_NonUS = HasNoTaxSelfEmploymentExpense_NonUS
            Me.IsNotValidNationality = IsNotValidNationality
            Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub
    End Structure
End Namespace
