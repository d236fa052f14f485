' Immutable set of six flags describing the editor's add/edit mode and record conditions, fixed
' when constructed since every property is read-only.
Namespace TaxReturn_NonUSFund.Editor
  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property FundYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNo_GreaterThan1 As Boolean
    Public Sub New(Add As Boolean, Edit As Boolean, FundYNAnswerID_IsNotYes As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNo_GreaterThan1 As Boolean)
      ' Parameters share the property names, so assignments target the underscore-prefixed backing
      ' fields of the read-only auto-properties.
      Me._Add = Add
      Me._Edit = Edit
      Me._FundYNAnswerID_IsNotYes = FundYNAnswerID_IsNotYes
      Me._IsNotValidNationality = IsNotValidNationality
      Me._TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
      Me._VersionNo_GreaterThan1 = VersionNo_GreaterThan1
    End Sub
  End Structure
End Namespace
