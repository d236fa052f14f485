' Stores six Boolean flags given to the constructor and exposes them as read-only properties, so a
' State cannot change after it is built. Nothing here computes them, so callers must work out each
' one, such as whether VersionNo exceeds 1.
Namespace TaxReturn_NonUSPrivatePension.Editor

  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property NonUSPrivatePensionYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNo_GreaterThan1 As Boolean

    ''' <summary>
    ''' A default State built without this constructor has every flag False.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, IsNotValidNationality As Boolean, NonUSPrivatePensionYNAnswerID_IsNotYes As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNo_GreaterThan1 As Boolean)
      Me.Add = Add
      Me.Edit = Edit
      Me.IsNotValidNationality = IsNotValidNationality
      Me.NonUSPrivatePensionYNAnswerID_IsNotYes = NonUSPrivatePensionYNAnswerID_IsNotYes
      Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
      Me.VersionNo_GreaterThan1 = VersionNo_GreaterThan1
    End Sub

  End Structure

End Namespace
