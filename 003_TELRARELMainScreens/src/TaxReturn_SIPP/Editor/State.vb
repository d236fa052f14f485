Namespace TaxReturn_SIPP.Editor
''' <summary>
''' Immutable set of six flags: every property is ReadOnly and set only by the constructor, so a
''' different state needs a new value, and the default State() has all six False.
''' </summary>
Public Structure State
  ''' <summary>
  ''' Six positional booleans. Callers must pass them in this exact order, because swapping two
  ''' still compiles.
  ''' </summary>
  Public Sub New (Add as boolean, Edit as boolean, IsNotValidNationality as boolean, SIPPYNAnswerID_IsNotYes as boolean, TaxReturnStatusID_IsFinal as boolean, VersionNo_GreaterThan1 as boolean)
    ' Me. is needed because each parameter has the same name as its property and would otherwise
    ' hide it.
    Me.Add = Add
    Me.Edit = Edit
    Me.IsNotValidNationality = IsNotValidNationality
    Me.SIPPYNAnswerID_IsNotYes = SIPPYNAnswerID_IsNotYes
    Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    Me.VersionNo_GreaterThan1 = VersionNo_GreaterThan1
  End Sub
  Public ReadOnly Property Add As boolean
  Public ReadOnly Property Edit As boolean
  Public ReadOnly Property IsNotValidNationality As boolean
  
  Public ReadOnly Property SIPPYNAnswerID_IsNotYes As boolean
  
  Public ReadOnly Property TaxReturnStatusID_IsFinal As boolean
  
  Public ReadOnly Property VersionNo_GreaterThan1 As boolean
  
End Structure

End Namespace
