' An immutable value type holding four read-only Boolean flags, fixed once by the constructor;
' being a structure, each assignment copies it.
Namespace TaxEmployment.Editor

    Public Structure State
        Public Sub New(Add As Boolean, Edit As Boolean, IsNotOther As Boolean, TaxReturnStatusID_IsFinal As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.IsNotOther = IsNotOther
            Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property IsNotOther As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    End Structure

End Namespace
