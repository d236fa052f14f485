Namespace TaxEmploymentStockOption_NonUS.Editor

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property CompensationTypeID_IsNotOther As Boolean
    Public ReadOnly Property CompensationTypeID_IsRestrictedStockUnits As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal CompensationTypeID_IsNotOther As Boolean, ByVal CompensationTypeID_IsRestrictedStockUnits As Boolean, ByVal Edit As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
      _Add = Add
      _CompensationTypeID_IsNotOther = CompensationTypeID_IsNotOther
      _CompensationTypeID_IsRestrictedStockUnits = CompensationTypeID_IsRestrictedStockUnits
      _Edit = Edit
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

  End Structure

End Namespace
