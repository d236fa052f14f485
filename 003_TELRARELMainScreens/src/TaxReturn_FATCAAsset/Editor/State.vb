' Holds five read-only flags for the editor: add mode, edit mode, the answer and nationality
' conditions, and whether the return status is final. All of them are set once by the constructor.
' As a structure, it is copied by value when assigned or passed.
Namespace TaxReturn_FATCAAsset.Editor
    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property FATCAAssetYNAnswerID_IsNotNo As Boolean
        Public ReadOnly Property IsNotValidNationality As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

        ''' <summary>
        ''' Initializes a new instance of the <see cref="State"/> structure.
        ''' </summary>
        Public Sub New(ByVal Add As Boolean,
                               ByVal Edit As Boolean,
                               ByVal FATCAAssetYNAnswerID_IsNotNo As Boolean,
                               ByVal IsNotValidNationality As Boolean,
                               ByVal TaxReturnStatusID_IsFinal As Boolean)

            Me.Add = Add
            Me.Edit = Edit
            Me.FATCAAssetYNAnswerID_IsNotNo = FATCAAssetYNAnswerID_IsNotNo
            Me.IsNotValidNationality = IsNotValidNationality
            Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
        End Sub

    End Structure
End Namespace
