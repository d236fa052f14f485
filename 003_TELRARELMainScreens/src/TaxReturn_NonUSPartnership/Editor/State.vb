Imports TELRAREL.Common.Helpers

Namespace TaxReturn_NonUSPartnership.Editor
''' <summary>
''' An immutable snapshot of the conditions that RefreshState uses to enable or disable controls.
''' </summary>
Public Structure State

#Region " Public Properties "

    ''' <summary>
    ''' Add and Edit are separate flags and nothing here keeps them exclusive, so a caller may see
    ''' both True or both False.
    ''' </summary>
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    ''' <summary>
    ''' True means the answer is anything other than Yes.
    ''' </summary>
    Public ReadOnly Property NonUSPartnershipYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
#End Region

#Region " Constructors "

    ''' <summary>
    ''' A parameterless State, being a structure, has every flag False. Values only come in through
    ''' here, so a changed condition needs a new State.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsNotValidNationality As Boolean, ByVal NonUSPartnershipYNAnswerID_IsNotYes As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.IsNotValidNationality = IsNotValidNationality
        Me.NonUSPartnershipYNAnswerID_IsNotYes = NonUSPartnershipYNAnswerID_IsNotYes
        Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

#End Region

End Structure
End Namespace
