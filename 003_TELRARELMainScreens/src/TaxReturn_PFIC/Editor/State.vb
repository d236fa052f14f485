' Holds an immutable snapshot of ten boolean flags that describe the editor's mode and answers.
' The values are set once through the constructor and can only be read afterwards.
Namespace TaxReturn_PFIC.Editor

    ''' <summary>
    ''' Being a structure, a parameterless New State or a default value has all ten flags False.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add() As Boolean
        Public ReadOnly Property Edit() As Boolean
        Public ReadOnly Property HasNoTaxPFIC() As Boolean
        Public ReadOnly Property IsNotValidNationality() As Boolean
        Public ReadOnly Property IsTrue() As Boolean
        Public ReadOnly Property PFICCriteriaYNAnswerID_IsNotNo() As Boolean
        Public ReadOnly Property PFICStatementYNAnswerID_IsNotNo() As Boolean
        Public ReadOnly Property PFICYNAnswerID_IsNotYes() As Boolean
        Public ReadOnly Property TaxReturnStatusID_IsFinal() As Boolean
        Public ReadOnly Property VersionNoEquals1() As Boolean

        ''' <summary>
        ''' Every parameter is Boolean and matched by position, so passing two values in the wrong
        ''' order still compiles and silently swaps those flags. The read-only auto-properties can
        ''' only be assigned here.
        ''' </summary>
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxPFIC As Boolean, ByVal IsNotValidNationality As Boolean, ByVal IsTrue As Boolean, ByVal PFICCriteriaYNAnswerID_IsNotNo As Boolean, ByVal PFICStatementYNAnswerID_IsNotNo As Boolean, ByVal PFICYNAnswerID_IsNotYes As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNoEquals1 As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.HasNoTaxPFIC = HasNoTaxPFIC
            Me.IsNotValidNationality = IsNotValidNationality
            Me.IsTrue = IsTrue
            Me.PFICCriteriaYNAnswerID_IsNotNo = PFICCriteriaYNAnswerID_IsNotNo
            Me.PFICStatementYNAnswerID_IsNotNo = PFICStatementYNAnswerID_IsNotNo
            Me.PFICYNAnswerID_IsNotYes = PFICYNAnswerID_IsNotYes
            Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
            Me.VersionNoEquals1 = VersionNoEquals1
        End Sub
    End Structure

End Namespace
