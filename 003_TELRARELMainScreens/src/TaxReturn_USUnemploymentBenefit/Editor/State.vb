' An immutable value that carries add and edit mode plus the record's nationality and final-status
' flags. Each property can be set only through the constructor.
Namespace TaxReturn_USUnemploymentBenefit.Editor

    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property IsNotValidNationality As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
            _Add = Add
            _Edit = Edit
            _IsNotValidNationality = IsNotValidNationality
            _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub
    End Structure

End Namespace
