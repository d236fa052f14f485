' Immutable snapshot of the editor's conditions, built by BusinessLogic.GetState and read by
' RefreshState to decide which controls to disable.
Namespace TaxReturn_HSADistribution.Editor
Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property HSADistributionYNAnswer_IsNotYes As Boolean
  Public ReadOnly Property IsNotValidNationality As Boolean
  Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

  ''' <summary>
  ''' As built by GetState, exactly one of Add and Edit is True.
  ''' </summary>
  Public Sub New(Add As Boolean, Edit As Boolean, HSADistributionYNAnswer_IsNotYes As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
    Me.Add = Add
    Me.Edit = Edit
    Me.HSADistributionYNAnswer_IsNotYes = HSADistributionYNAnswer_IsNotYes
    Me.IsNotValidNationality = IsNotValidNationality
    Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
  End Sub
End Structure
End Namespace
