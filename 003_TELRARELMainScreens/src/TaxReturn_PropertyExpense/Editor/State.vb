Namespace TaxReturn_PropertyExpense.Editor
  Public Structure State

#Region " State Value Accessors "

#Region " Screen Control Enabled States "

#End Region

#Region " Datasource States "

    Public ReadOnly Property HasNoProformaData() As Boolean
    Public ReadOnly Property HasNoTaxPropertyExpense() As Boolean
    Public ReadOnly Property IsNotValidNationality() As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal() As Boolean

#End Region

#End Region

#Region " Constructor "

    ''' <summary>
    ''' All four parameters are Boolean, so callers must keep this exact order; swapped arguments
    ''' would still compile.
    ''' </summary>
    Public Sub New(ByVal HasNoProformaData As Boolean, ByVal HasNoTaxPropertyExpense As Boolean, ByVal IsNotValidNationality As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
      Me.HasNoProformaData = HasNoProformaData
      Me.HasNoTaxPropertyExpense = HasNoTaxPropertyExpense
      Me.IsNotValidNationality = IsNotValidNationality
      Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

#End Region

  End Structure
End Namespace
