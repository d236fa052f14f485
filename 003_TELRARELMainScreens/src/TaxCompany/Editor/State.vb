Option Explicit On
Option Infer Off
Option Strict On

Namespace TaxCompany.Editor

    ''' <summary>
    ''' Read-only set of flags; values are set only through the constructor. A default State has
    ''' every flag False.
    ''' </summary>
    Public Structure State

#Region " Fields "

        ''' <summary>
        ''' Add and Edit are separate flags, and nothing in this structure requires exactly one of
        ''' them to be set.
        ''' </summary>
        Private _Add As Boolean
        ''' <summary>
        ''' This and every other field are written only by the constructor, because no other member
        ''' of the structure assigns them. A State therefore keeps the values it was built with.
        ''' </summary>
        Private _CompleteBeforeApril15YNAnswerID_IsNotNo As Boolean
        ''' <summary>
        ''' Names ending in IsNotNo or IsNotYes hold whatever Boolean the caller passed. The
        ''' structure never evaluates an answer itself; it only stores the flag.
        ''' </summary>
        Private _ContinueToFileYNAnswerID_IsNotNo As Boolean
        Private _Edit As Boolean
        Private _Form5471FiledTypeID_IsNotYes As Boolean
        Private _HasNoCountryID As Boolean
        Private _HasNoTaxCompanySocialSecurityAgreement As Boolean
        Private _IsCompanyQuestionnaireYNAnswerIDDisabled As Boolean
        Private _IsTreatAsFDEYNAnswerIDDisabled As Boolean
        Private _Ownership100PercentYNAnswerID_IsNotYes As Boolean

#End Region

#Region " Properties "

        ''' <summary>
        ''' Each property only returns its backing field. None of them computes, validates or
        ''' combines flags, so no rule linking two flags is enforced in this structure.
        ''' </summary>
        Public ReadOnly Property Add As Boolean
            Get
                Return _Add
            End Get
        End Property
        Public ReadOnly Property CompleteBeforeApril15YNAnswerID_IsNotNo As Boolean
            Get
                Return _CompleteBeforeApril15YNAnswerID_IsNotNo
            End Get
        End Property
        Public ReadOnly Property ContinueToFileYNAnswerID_IsNotNo As Boolean
            Get
                Return _ContinueToFileYNAnswerID_IsNotNo
            End Get
        End Property
        ''' <summary>
        ''' Edit is read independently of Add. Both can be True or both False in the same State, so
        ''' code that branches on one flag should not assume anything about the other.
        ''' </summary>
        Public ReadOnly Property Edit As Boolean
            Get
                Return _Edit
            End Get
        End Property
        Public ReadOnly Property Form5471FiledTypeID_IsNotYes As Boolean
            Get
                Return _Form5471FiledTypeID_IsNotYes
            End Get
        End Property
        Public ReadOnly Property HasNoCountryID As Boolean
            Get
                Return _HasNoCountryID
            End Get
        End Property
        Public ReadOnly Property HasNoTaxCompanySocialSecurityAgreement As Boolean
            Get
                Return _HasNoTaxCompanySocialSecurityAgreement
            End Get
        End Property
        Public ReadOnly Property IsCompanyQuestionnaireYNAnswerIDDisabled As Boolean
            Get
                Return _IsCompanyQuestionnaireYNAnswerIDDisabled
            End Get
        End Property
        Public ReadOnly Property IsTreatAsFDEYNAnswerIDDisabled As Boolean
            Get
                Return _IsTreatAsFDEYNAnswerIDDisabled
            End Get
        End Property
        ''' <summary>
        ''' State is a Structure, so assigning it to another variable copies all ten flags.
        ''' Replacing a State later leaves earlier copies unchanged.
        ''' </summary>
        Public ReadOnly Property Ownership100PercentYNAnswerID_IsNotYes As Boolean
            Get
                Return _Ownership100PercentYNAnswerID_IsNotYes
            End Get
        End Property


#End Region

#Region " Constructors "

        ''' <summary>
        ''' All ten parameters are Boolean and positional, so swapping two arguments still compiles
        ''' but sets the wrong flags. Keep the call sites in this order.
        ''' </summary>
        Public Sub New(
             Add As Boolean _
            , CompleteBeforeApril15YNAnswerID_IsNotNo As Boolean _
            , ContinueToFileYNAnswerID_IsNotNo As Boolean _
            , Edit As Boolean _
            , Form5471FiledTypeID_IsNotYes As Boolean _
            , HasNoCountryID As Boolean _
            , HasNoTaxCompanySocialSecurityAgreement As Boolean _
            , IsCompanyQuestionnaireYNAnswerIDDisabled As Boolean _
            , IsTreatAsFDEYNAnswerIDDisabled As Boolean _
            , Ownership100PercentYNAnswerID_IsNotYes As Boolean
        )
            ' Each field takes the parameter in the same position. Since this is the only place
            ' the fields are set, any new flag needs both a parameter and an assignment added
            ' here.
            _Add = Add
            _CompleteBeforeApril15YNAnswerID_IsNotNo = CompleteBeforeApril15YNAnswerID_IsNotNo
            _ContinueToFileYNAnswerID_IsNotNo = ContinueToFileYNAnswerID_IsNotNo
            _Edit = Edit
            _Form5471FiledTypeID_IsNotYes = Form5471FiledTypeID_IsNotYes
            ' Values are stored exactly as passed, with no negation or defaulting. For example,
            ' passing True here makes the HasNoCountryID property return True.
            _HasNoCountryID = HasNoCountryID
            _HasNoTaxCompanySocialSecurityAgreement = HasNoTaxCompanySocialSecurityAgreement
            _IsCompanyQuestionnaireYNAnswerIDDisabled = IsCompanyQuestionnaireYNAnswerIDDisabled
            _IsTreatAsFDEYNAnswerIDDisabled = IsTreatAsFDEYNAnswerIDDisabled
            ' Once this line runs, all ten fields are set. To change a single flag, build a new
            ' State and pass the other nine values through from the old one.
            _Ownership100PercentYNAnswerID_IsNotYes = Ownership100PercentYNAnswerID_IsNotYes
        End Sub


#End Region

    End Structure

End Namespace
