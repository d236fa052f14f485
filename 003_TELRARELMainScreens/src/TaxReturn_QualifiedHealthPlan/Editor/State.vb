' Read-only snapshot of five flags describing the editor's mode and record: add or edit, invalid
' nationality, whether the plan answer is No, and whether the tax return status is final. The
' values are set only through the constructor.
Namespace TaxReturn_QualifiedHealthPlan.Editor

  Public Structure State
      Public ReadOnly Property Add As Boolean
      Public ReadOnly Property Edit As Boolean
      Public ReadOnly Property IsNotValidNationality As Boolean
      Public ReadOnly Property QualifiedHealthPlanYNAnswerID_IsNo As Boolean
      Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
      Public Sub New(ByVal Add As Boolean, Edit As Boolean, IsNotValidNationality As Boolean, QualifiedHealthPlanYNAnswerID_IsNo As Boolean, TaxReturnStatusID_IsFinal As Boolean)
          _Add = Add
          _Edit = Edit
          _IsNotValidNationality = IsNotValidNationality
          _QualifiedHealthPlanYNAnswerID_IsNo = QualifiedHealthPlanYNAnswerID_IsNo
          _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
      End Sub
  End Structure

End Namespace
