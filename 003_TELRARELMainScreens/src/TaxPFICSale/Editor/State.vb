' Holds four screen flags as an immutable value. The read-only auto-properties can be assigned
' only in the constructor, so a new State is built whenever the flags change.
Namespace TaxPFICSale.Editor
    Public Structure State
        '   Screen State Variables
        ReadOnly Property Add As Boolean
        ReadOnly Property Edit As Boolean
        ReadOnly Property MarkToMarket_IsNotNo As Boolean
        ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

        ''' <summary>
        ''' Parameters share the property names, so Me. is needed to assign the properties rather
        ''' than the arguments.
        ''' </summary>
        Public Sub New(Add As Boolean,
                       Edit As Boolean,
                       MarkToMarket_IsNotNo As Boolean,
                       TaxReturnStatusID_IsFinal As Boolean
                      )
            Me.Add = Add
            Me.Edit = Edit
            Me.MarkToMarket_IsNotNo = MarkToMarket_IsNotNo
            Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub

    End Structure
End Namespace
