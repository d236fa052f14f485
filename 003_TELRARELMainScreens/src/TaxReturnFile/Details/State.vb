' Immutable value holding four flags fixed at construction: Add, Edit, HasNoTaxReturnFile and
' TaxReturnStatusID_IsFinal.
Namespace TaxReturnFile.Details


  Public Structure State

    ''' <summary>
    ''' The properties are read-only, so only this constructor sets them; a default State has all
    ''' four False.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxReturnFile As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
      _Add = Add
      _Edit = Edit

			_HasNoTaxReturnFile = HasNoTaxReturnFile
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoTaxReturnFile As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

  End Structure

End Namespace
