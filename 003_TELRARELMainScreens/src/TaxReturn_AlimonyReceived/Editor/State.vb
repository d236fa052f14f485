' Holds an immutable snapshot of six yes/no conditions for the alimony editor, covering add or
' edit mode, the received-answer, existing records, nationality validity and final return status.
Option Explicit On
Option Strict On

Namespace TaxReturn_AlimonyReceived.Editor
Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property AlimonyRecivedYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoTaxAlimony_Received As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    ''' <summary>
    ''' Arguments are in the same order as the properties. The read-only auto-properties can only be
    ''' set here, through their underscore backing fields.
    ''' </summary>
    Public Sub New(ByVal Add as Boolean, ByVal AlimonyRecivedYNAnswerID_IsNotYes as Boolean, ByVal Edit as Boolean, ByVal HasNoTaxAlimony_Received as Boolean, ByVal IsNotValidNationality as Boolean, ByVal TaxReturnStatusID_IsFinal as Boolean )
        _Add = Add
        _AlimonyRecivedYNAnswerID_IsNotYes = AlimonyRecivedYNAnswerID_IsNotYes
        _Edit = Edit
        _HasNoTaxAlimony_Received = HasNoTaxAlimony_Received
        _IsNotValidNationality = IsNotValidNationality
        _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub
End Structure
End Namespace
