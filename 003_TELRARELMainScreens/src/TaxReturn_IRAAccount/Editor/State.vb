' Holds an immutable snapshot of six flags for the editor's mode and conditions; each flag is set
' once through the constructor and exposed read-only.
Imports TELRAREL.Common

Namespace TaxReturn_IRAAccount.Editor
Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoTaxIRAContribution As Boolean
    Public ReadOnly Property IRAAccountYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    ''' <summary>
    ''' All arguments are Booleans passed by position, so swapping two at a call site silently swaps
    ''' their meaning.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxIRAContribution As Boolean, ByVal IRAAccountYNAnswerID_IsNotYes As Boolean, ByVal IsNotValidNationality As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
        _Add = Add
        _Edit = Edit
        _HasNoTaxIRAContribution = HasNoTaxIRAContribution
        _IRAAccountYNAnswerID_IsNotYes = IRAAccountYNAnswerID_IsNotYes
        _IsNotValidNationality = IsNotValidNationality
        _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub
End Structure
End Namespace
