' An immutable pair of flags built by GetState. Either flag being True denies the Add and Edit
' buttons.
Namespace TaxReturn_FBAR.Editor
Public Structure State

    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
        _IsNotValidNationality = IsNotValidNationality
        _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

End Structure
End Namespace
