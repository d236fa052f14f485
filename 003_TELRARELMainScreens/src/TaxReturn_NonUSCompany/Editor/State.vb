' Holds a read-only snapshot of boolean conditions for the editor. Every flag is set only through
' the constructor and cannot change afterwards. Because State is a Structure, a default value such
' as New State() or Nothing has every flag False. The constructor does not check the flags against
' one another, so pairs such as IsNotNo and IsNotYes, or VersionNo_GreaterThan1 and
' VersionNoEquals1, can both be True or both be False.
Namespace TaxReturn_NonUSCompany.Editor
    Public Structure State

        ' Booleans for If Else
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoTaxCompany As Boolean
        Public ReadOnly Property IsNotValidNationality As Boolean
        Public ReadOnly Property IsQuestionnaireReq As Boolean
        ''' <summary>
        ''' The Not-No and Not-Yes flags for each answer are stored independently, and neither is
        ''' derived from the other.
        ''' </summary>
        Public ReadOnly Property NonUSCompany10PercentYNAnswerID_IsNotNo As Boolean
        Public ReadOnly Property NonUSCompany10PercentYNAnswerID_IsNotYes As Boolean
        Public ReadOnly Property NonUSCompany50PercentYNAnswerID_IsNotNo As Boolean
        Public ReadOnly Property NonUSCompany50PercentYNAnswerID_IsNotYes As Boolean
        Public ReadOnly Property NonUSCompanyFamilyPercentID_IsMoreThan50 As Boolean
        Public ReadOnly Property NonUSCompanyFamilyYNAnswerID_IsNotYes As Boolean
        Public ReadOnly Property NonUSCompanyYNAnswerID_IsNotYes As Boolean

        ''' <summary>
        ''' The version flags are separate inputs, and nothing here keeps them consistent with each
        ''' other.
        ''' </summary>
        Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
        Public ReadOnly Property VersionNo_GreaterThan1 As Boolean
        Public ReadOnly Property VersionNoEquals1 As Boolean

        ''' <summary>
        ''' All fifteen parameters are Boolean and are passed by position. Swapping two arguments
        ''' still compiles, so named arguments at the call site help keep each value in its own
        ''' property.
        ''' </summary>
        Public Sub New(ByVal Add As Boolean,
                       ByVal Edit As Boolean,
                       ByVal HasNoTaxCompany As Boolean,
                       ByVal IsNotValidNationality As Boolean,
                       ByVal IsQuestionnaireReq As Boolean,
                       ByVal NonUSCompany10PercentYNAnswerID_IsNotNo As Boolean,
                       ByVal NonUSCompany10PercentYNAnswerID_IsNotYes As Boolean,
                       ByVal NonUSCompany50PercentYNAnswerID_IsNotNo As Boolean,
                       ByVal NonUSCompany50PercentYNAnswerID_IsNotYes As Boolean,
                       ByVal NonUSCompanyFamilyPercentID_IsMoreThan50 As Boolean,
                       ByVal NonUSCompanyFamilyYNAnswerID_IsNotYes As Boolean,
                       ByVal NonUSCompanyYNAnswerID_IsNotYes As Boolean,
                       ByVal TaxReturnStatusID_IsFinal As Boolean,
                       ByVal VersionNo_GreaterThan1 As Boolean,
                       ByVal VersionNoEquals1 As Boolean)

            ' Read-only auto properties can only be assigned inside the constructor, which is why
            ' every flag is set here.
            Me.Add = Add
            Me.Edit = Edit
            Me.HasNoTaxCompany = HasNoTaxCompany
            Me.IsNotValidNationality = IsNotValidNationality
            Me.IsQuestionnaireReq = IsQuestionnaireReq
            Me.NonUSCompany10PercentYNAnswerID_IsNotNo = NonUSCompany10PercentYNAnswerID_IsNotNo
            Me.NonUSCompany10PercentYNAnswerID_IsNotYes = NonUSCompany10PercentYNAnswerID_IsNotYes
            Me.NonUSCompany50PercentYNAnswerID_IsNotNo = NonUSCompany50PercentYNAnswerID_IsNotNo
            Me.NonUSCompany50PercentYNAnswerID_IsNotYes = NonUSCompany50PercentYNAnswerID_IsNotYes
            Me.NonUSCompanyFamilyPercentID_IsMoreThan50 = NonUSCompanyFamilyPercentID_IsMoreThan50
            Me.NonUSCompanyFamilyYNAnswerID_IsNotYes = NonUSCompanyFamilyYNAnswerID_IsNotYes
            Me.NonUSCompanyYNAnswerID_IsNotYes = NonUSCompanyYNAnswerID_IsNotYes
            Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
            Me.VersionNo_GreaterThan1 = VersionNo_GreaterThan1
            Me.VersionNoEquals1 = VersionNoEquals1

        End Sub

    End Structure

End Namespace
