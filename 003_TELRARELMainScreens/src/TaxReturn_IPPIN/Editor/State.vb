' Immutable snapshot of seven boolean conditions of the IPPIN editor, such as whether it is adding
' or editing, whether the return is final, and whether each IPPIN answer is not Yes. The single
' constructor fixes all seven values.
Namespace TaxReturn_IPPIN.Editor

    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property InclSpouse_IsNo As Boolean
        Public ReadOnly Property IPPINYNAnswerID_IsNotYes As Boolean
        Public ReadOnly Property IsNotValidNationality As Boolean
        Public ReadOnly Property SpouseIPPINYNAnswerID_IsNotYes As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

        ''' <summary>
        ''' The parameter names hide the property names, so values are written through the generated
        ''' backing fields such as _Add.
        ''' </summary>
        Public Sub New(Add As Boolean, Edit As Boolean, InclSpouse_IsNo As Boolean, IPPINYNAnswerID_IsNotYes As Boolean, IsNotValidNationality As Boolean, SpouseIPPINYNAnswerID_IsNotYes As Boolean, TaxReturnStatusID_IsFinal As Boolean)
            _Add = Add
            _Edit = Edit
            _InclSpouse_IsNo = InclSpouse_IsNo
            _IPPINYNAnswerID_IsNotYes = IPPINYNAnswerID_IsNotYes
            _IsNotValidNationality = IsNotValidNationality
            _SpouseIPPINYNAnswerID_IsNotYes = SpouseIPPINYNAnswerID_IsNotYes
            _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub
    End Structure

End Namespace
