' Immutable snapshot of the editor's mode and lock flags, rebuilt by GetState on each
' RefreshState; either lock flag makes the combo box and Save read-only.
Namespace TaxReturn_EducationExpense.Editor

  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsNotValidNationality As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
      _Add = Add
      _Edit = Edit
      _IsNotValidNationality = IsNotValidNationality
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

  End Structure
End Namespace
