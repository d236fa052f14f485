' Immutable value holding the add and edit flags and whether the improvement type is not "other",
' all fixed by the constructor.
Namespace TaxCapitalGainPropertyImprovement.Editor
Public Structure State
    ReadOnly Property Add As Boolean
    ReadOnly Property Edit As Boolean

    '   !! OTHER
    ReadOnly Property ImprovementTypeID_IsNotOther As Boolean

    Public Sub New(Add As Boolean,
                   Edit As Boolean,
                   ImprovementTypeID_IsNotOther As Boolean)
        Me.Add = Add
        Me.Edit = Edit

        '   !! OTHER
        Me.ImprovementTypeID_IsNotOther = ImprovementTypeID_IsNotOther

    End Sub

End Structure
End Namespace
