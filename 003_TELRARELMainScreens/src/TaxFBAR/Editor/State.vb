' Bundles forty-one Boolean flags about one account entry into a single immutable value that can
' be passed as one argument instead of many. The values arrive only through the positional
' constructor, are copied unchanged into private fields, and are read back through read-only
' properties that return those fields as stored. Nothing here computes, validates or cross-checks
' a flag; every combined or negated condition is worked out by whatever builds the value. Because
' it is a Structure, each assignment or by-value pass copies all forty-one flags, so a receiver
' never sees later changes made to another copy.
Namespace TaxFBAR.Editor

    ''' <summary>
    ''' A Structure also has the implicit parameterless constructor, so Dim s As State or New
    ''' State() yields a value whose every flag is False. For the many flags phrased as IsNot or
    ''' HasNo, that default asserts the opposite of the name, e.g. HasNoFBARAccountTypeID = False,
    ''' so an unfilled value is not neutral. Equals, inherited from ValueType, compares field by
    ''' field, so two values built from the same forty-one arguments are equal; the = operator is
    ''' not defined here and will not compile on two States.
    ''' </summary>
    Public Structure State

#Region " Member Variables "

        ''' <summary>
        ''' Fields, properties and constructor parameters all follow the same alphabetical order,
        ''' one of each per flag. The fields are written only in the constructor; they lack the
        ''' ReadOnly keyword, so the guarantee that a value never changes after construction rests
        ''' on no member of this structure assigning them again.
        ''' </summary>
        Private _AccountHoldsYearEndCashYNAnswerID_IsNotYes As Boolean
        Private _AccountIncludesSharesYNAnswerID_IsNotYes_IsNotISA As Boolean
        Private _AccountOwnershipTypeID_IsNotJointAccountWithOthers As Boolean
        ''' <summary>
        ''' The Is and IsNot forms of signature authority are stored as two independent flags.
        ''' Nothing forces them to be complementary: passing True for both, or False for both, is
        ''' accepted and each property then reports exactly what was passed.
        ''' </summary>
        Private _AccountOwnershipTypeID_IsNotSignatureAuthority As Boolean
        Private _AccountOwnershipTypeID_IsSignatureAuthority As Boolean
        ''' <summary>
        ''' Add and Edit are likewise separate; the structure accepts both True or both False, so
        ''' code reading them should not assume exactly one is set.
        ''' </summary>
        Private _Add As Boolean
        Private _ClosedThisYearYNAnswerID_IsNotYes As Boolean
        ''' <summary>
        ''' The three country flags are not derived from each other. CountryID_IsNotUKOrCanada is
        ''' kept as its own argument rather than computed as CountryID_IsNotUK And
        ''' CountryID_IsNotCanada, so a caller that sets the first two must set the third
        ''' consistently itself.
        ''' </summary>
        Private _CountryID_IsNotCanada As Boolean
        Private _CountryID_IsNotUK As Boolean
        Private _CountryID_IsNotUKOrCanada As Boolean
        Private _Edit As Boolean
        Private _FBARAccountTypeID_HasNoShares As Boolean
        Private _FBARAccountTypeID_HasNoSIPCriteria As Boolean
        Private _FBARAccountTypeID_IsNotBank As Boolean
        Private _FBARAccountTypeID_IsNotLifeInsurance As Boolean
        Private _FBARAccountTypeID_IsNotOther As Boolean
        Private _FBARAccountTypeID_IsNotPension As Boolean
        Private _FBARAccountTypeID_IsNotSIP As Boolean
        Private _FBARAccountTypeID_IsNotTPSA As Boolean
        ''' <summary>
        ''' Compound flags such as this one join several conditions into one name. Each is stored as
        ''' given and is not recomputed from the simpler flags held alongside it, such as
        ''' FBARAccountTypeID_IsNotPension, CountryID_IsNotUK or
        ''' PensionContributionTypeID_IsNotMoreThanEmployer; changing one simple flag in a new value
        ''' does not update the compound ones.
        ''' </summary>
        Private _FBARAccountTypeID_IsPension_CountryID_IsNotUK_IsNotMoreThanEmployer As Boolean
        Private _FBARAccountTypeID_IsPension_PensionTypeID_IsNotDefinedContribution As Boolean
        Private _FBARAccountTypeID_IsPension_SIPCriteriaYNAnswerID_IsNotNo As Boolean
        Private _FBARAccountTypeID_IsPension_UKContractBasedGroupPensionYNAnswerID_IsNotNo As Boolean
        Private _FBARAccountTypeID_IsSIP_CountryID_IsCanada_SIPTypeID_IsNotOther As Boolean
        Private _FBARAccountTypeID_IsSIP_SIPCriteriaYNAnswerID_IsNotNo As Boolean
        Private _FBARAccountTypeID_IsTPSA_UKCashISAYNAnswerID_IsNotNo As Boolean
        ''' <summary>
        ''' The HasNo flags are plain Booleans like the rest; there is no nullable or third state,
        ''' so absent and present are the only two cases this structure can carry.
        ''' </summary>
        Private _HasNoAccountOwnershipTypeID As Boolean
        Private _HasNoFBARAccountTypeID As Boolean
        ''' <summary>
        ''' HasProformaData is one of the few flags phrased positively, so its default of False
        ''' matches its name: a default-constructed value reports no such data.
        ''' </summary>
        Private _HasProformaData As Boolean
        Private _InclSpouse_IsNo As Boolean
        Private _OpenedThisYearYNAnswerID_IsNotYes As Boolean
        Private _OtherAccountMedicalYNAnswerID_IsNotYes As Boolean
        Private _PensionContributionTypeID_IsNotMoreThanEmployer As Boolean
        Private _PensionTypeID_IsNotDefinedContribution As Boolean
        Private _TaxPreferredSavingsAccountTypeID_IsISA_UKCashISAYNAnswerID_IsNotNo As Boolean
        Private _TaxPreferredSavingsAccountTypeID_IsNotISA As Boolean
        Private _TaxPreferredSavingsAccountTypeID_IsNotOther As Boolean
        Private _TaxPreferredSavingsAccountTypeID_IsNotRESP As Boolean
        Private _TaxPreferredSavingsAccountTypeID_IsNotTFSA As Boolean
        ''' <summary>
        ''' IsRESP and IsNotRESP, like the signature-authority pair, are independent fields, so both
        ''' can be True in one value.
        ''' </summary>
        Private _TaxPreferredSavingsAccountTypeID_IsRESP As Boolean
        Private _TaxPreferredSavingsAccountTypeID_IsTPSA_IsNotAnnuityContract As Boolean

#End Region

#Region " Public Interface "

        ''' <summary>
        ''' Each property in this region has only a getter returning its backing field directly,
        ''' with no caching or computation, so reading a property any number of times costs the same
        ''' and gives the value stored at construction.
        ''' </summary>
        Public ReadOnly Property AccountHoldsYearEndCashYNAnswerID_IsNotYes As Boolean
            Get
                Return _AccountHoldsYearEndCashYNAnswerID_IsNotYes
            End Get
        End Property

        Public ReadOnly Property AccountIncludesSharesYNAnswerID_IsNotYes_IsNotISA As Boolean
            Get
                Return _AccountIncludesSharesYNAnswerID_IsNotYes_IsNotISA
            End Get
        End Property

        Public ReadOnly Property AccountOwnershipTypeID_IsNotJointAccountWithOthers As Boolean
            Get
                Return _AccountOwnershipTypeID_IsNotJointAccountWithOthers
            End Get
        End Property

        Public ReadOnly Property AccountOwnershipTypeID_IsNotSignatureAuthority As Boolean
            Get
                Return _AccountOwnershipTypeID_IsNotSignatureAuthority
            End Get
        End Property

        Public ReadOnly Property AccountOwnershipTypeID_IsSignatureAuthority As Boolean
            Get
                Return _AccountOwnershipTypeID_IsSignatureAuthority
            End Get
        End Property

        ''' <summary>
        ''' Add and Edit read like verbs, but here they are only stored flags; reading them performs
        ''' no action.
        ''' </summary>
        Public ReadOnly Property Add As Boolean
            Get
                Return _Add
            End Get
        End Property

        Public ReadOnly Property ClosedThisYearYNAnswerID_IsNotYes As Boolean
            Get
                Return _ClosedThisYearYNAnswerID_IsNotYes
            End Get
        End Property

        Public ReadOnly Property CountryID_IsNotCanada As Boolean
            Get
                Return _CountryID_IsNotCanada
            End Get
        End Property

        Public ReadOnly Property CountryID_IsNotUK As Boolean
            Get
                Return _CountryID_IsNotUK
            End Get
        End Property

        Public ReadOnly Property CountryID_IsNotUKOrCanada As Boolean
            Get
                Return _CountryID_IsNotUKOrCanada
            End Get
        End Property

        Public ReadOnly Property Edit As Boolean
            Get
                Return _Edit
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_HasNoShares As Boolean
            Get
                Return _FBARAccountTypeID_HasNoShares
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_HasNoSIPCriteria As Boolean
            Get
                Return _FBARAccountTypeID_HasNoSIPCriteria
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsNotBank As Boolean
            Get
                Return _FBARAccountTypeID_IsNotBank
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsNotLifeInsurance As Boolean
            Get
                Return _FBARAccountTypeID_IsNotLifeInsurance
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsNotOther As Boolean
            Get
                Return _FBARAccountTypeID_IsNotOther
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsNotPension As Boolean
            Get
                Return _FBARAccountTypeID_IsNotPension
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsNotSIP As Boolean
            Get
                Return _FBARAccountTypeID_IsNotSIP
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsNotTPSA As Boolean
            Get
                Return _FBARAccountTypeID_IsNotTPSA
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsPension_CountryID_IsNotUK_IsNotMoreThanEmployer As Boolean
            Get
                Return _FBARAccountTypeID_IsPension_CountryID_IsNotUK_IsNotMoreThanEmployer
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsPension_PensionTypeID_IsNotDefinedContribution As Boolean
            Get
                Return _FBARAccountTypeID_IsPension_PensionTypeID_IsNotDefinedContribution
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsPension_SIPCriteriaYNAnswerID_IsNotNo As Boolean
            Get
                Return _FBARAccountTypeID_IsPension_SIPCriteriaYNAnswerID_IsNotNo
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsPension_UKContractBasedGroupPensionYNAnswerID_IsNotNo As Boolean
            Get
                Return _FBARAccountTypeID_IsPension_UKContractBasedGroupPensionYNAnswerID_IsNotNo
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsSIP_CountryID_IsCanada_SIPTypeID_IsNotOther As Boolean
            Get
                Return _FBARAccountTypeID_IsSIP_CountryID_IsCanada_SIPTypeID_IsNotOther
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsSIP_SIPCriteriaYNAnswerID_IsNotNo As Boolean
            Get
                Return _FBARAccountTypeID_IsSIP_SIPCriteriaYNAnswerID_IsNotNo
            End Get
        End Property

        Public ReadOnly Property FBARAccountTypeID_IsTPSA_UKCashISAYNAnswerID_IsNotNo As Boolean
            Get
                Return _FBARAccountTypeID_IsTPSA_UKCashISAYNAnswerID_IsNotNo
            End Get
        End Property

        Public ReadOnly Property HasNoAccountOwnershipTypeID As Boolean
            Get
                Return _HasNoAccountOwnershipTypeID
            End Get
        End Property

        Public ReadOnly Property HasNoFBARAccountTypeID As Boolean
            Get
                Return _HasNoFBARAccountTypeID
            End Get
        End Property

        Public ReadOnly Property HasProformaData As Boolean
            Get
                Return _HasProformaData
            End Get
        End Property

        Public ReadOnly Property InclSpouse_IsNo As Boolean
            Get
                Return _InclSpouse_IsNo
            End Get
        End Property

        Public ReadOnly Property OpenedThisYearYNAnswerID_IsNotYes As Boolean
            Get
                Return _OpenedThisYearYNAnswerID_IsNotYes
            End Get
        End Property

        Public ReadOnly Property OtherAccountMedicalYNAnswerID_IsNotYes As Boolean
            Get
                Return _OtherAccountMedicalYNAnswerID_IsNotYes
            End Get
        End Property

        Public ReadOnly Property PensionContributionTypeID_IsNotMoreThanEmployer As Boolean
            Get
                Return _PensionContributionTypeID_IsNotMoreThanEmployer
            End Get
        End Property

        Public ReadOnly Property PensionTypeID_IsNotDefinedContribution As Boolean
            Get
                Return _PensionTypeID_IsNotDefinedContribution
            End Get
        End Property

        Public ReadOnly Property TaxPreferredSavingsAccountTypeID_IsISA_UKCashISAYNAnswerID_IsNotNo As Boolean
            Get
                Return _TaxPreferredSavingsAccountTypeID_IsISA_UKCashISAYNAnswerID_IsNotNo
            End Get
        End Property

        Public ReadOnly Property TaxPreferredSavingsAccountTypeID_IsNotISA As Boolean
            Get
                Return _TaxPreferredSavingsAccountTypeID_IsNotISA
            End Get
        End Property

        Public ReadOnly Property TaxPreferredSavingsAccountTypeID_IsNotOther As Boolean
            Get
                Return _TaxPreferredSavingsAccountTypeID_IsNotOther
            End Get
        End Property

        Public ReadOnly Property TaxPreferredSavingsAccountTypeID_IsNotRESP As Boolean
            Get
                Return _TaxPreferredSavingsAccountTypeID_IsNotRESP
            End Get
        End Property

        Public ReadOnly Property TaxPreferredSavingsAccountTypeID_IsNotTFSA As Boolean
            Get
                Return _TaxPreferredSavingsAccountTypeID_IsNotTFSA
            End Get
        End Property

        Public ReadOnly Property TaxPreferredSavingsAccountTypeID_IsRESP As Boolean
            Get
                Return _TaxPreferredSavingsAccountTypeID_IsRESP
            End Get
        End Property

        Public ReadOnly Property TaxPreferredSavingsAccountTypeID_IsTPSA_IsNotAnnuityContract As Boolean
            Get
                Return _TaxPreferredSavingsAccountTypeID_IsTPSA_IsNotAnnuityContract
            End Get
        End Property

#End Region

#Region " Public Constructors "

        ''' <summary>
        ''' Takes one Boolean per flag, in the same alphabetical order as the fields. Since every
        ''' parameter has the same type, the compiler cannot catch two arguments swapped by
        ''' position; callers can use Visual Basic named arguments, e.g. CountryID_IsNotUK:=True, so
        ''' each value binds by name. Adding a flag changes the parameter count, so every positional
        ''' New State(...) call must be updated with the new argument placed at its alphabetical
        ''' position.
        ''' </summary>
        Public Sub New(AccountHoldsYearEndCashYNAnswerID_IsNotYes As Boolean _
                       , AccountIncludesSharesYNAnswerID_IsNotYes_IsNotISA As Boolean _
                       , AccountOwnershipTypeID_IsNotJointAccountWithOthers As Boolean _
                       , AccountOwnershipTypeID_IsNotSignatureAuthority As Boolean _
                       , AccountOwnershipTypeID_IsSignatureAuthority As Boolean _
                       , Add As Boolean _
                       , ClosedThisYearYNAnswerID_IsNotYes As Boolean _
                       , CountryID_IsNotCanada As Boolean _
                       , CountryID_IsNotUK As Boolean _
                       , CountryID_IsNotUKOrCanada As Boolean _
                       , Edit As Boolean _
                       , FBARAccountTypeID_HasNoShares As Boolean _
                       , FBARAccountTypeID_HasNoSIPCriteria As Boolean _
                       , FBARAccountTypeID_IsNotBank As Boolean _
                       , FBARAccountTypeID_IsNotLifeInsurance As Boolean _
                       , FBARAccountTypeID_IsNotOther As Boolean _
                       , FBARAccountTypeID_IsNotPension As Boolean _
                       , FBARAccountTypeID_IsNotSIP As Boolean _
                       , FBARAccountTypeID_IsNotTPSA As Boolean _
                       , FBARAccountTypeID_IsPension_CountryID_IsNotUK_IsNotMoreThanEmployer As Boolean _
                       , FBARAccountTypeID_IsPension_PensionTypeID_IsNotDefinedContribution As Boolean _
                       , FBARAccountTypeID_IsPension_SIPCriteriaYNAnswerID_IsNotNo As Boolean _
                       , FBARAccountTypeID_IsPension_UKContractBasedGroupPensionYNAnswerID_IsNotNo As Boolean _
                       , FBARAccountTypeID_IsSIP_CountryID_IsCanada_SIPTypeID_IsNotOther As Boolean _
                       , FBARAccountTypeID_IsSIP_SIPCriteriaYNAnswerID_IsNotNo As Boolean _
                       , FBARAccountTypeID_IsTPSA_UKCashISAYNAnswerID_IsNotNo As Boolean _
                       , HasNoAccountOwnershipTypeID As Boolean _
                       , HasNoFBARAccountTypeID As Boolean _
                       , HasProformaData As Boolean _
                       , InclSpouse_IsNo As Boolean _
                       , OpenedThisYearYNAnswerID_IsNotYes As Boolean _
                       , OtherAccountMedicalYNAnswerID_IsNotYes As Boolean _
                       , PensionContributionTypeID_IsNotMoreThanEmployer As Boolean _
                       , PensionTypeID_IsNotDefinedContribution As Boolean _
                       , TaxPreferredSavingsAccountTypeID_IsISA_UKCashISAYNAnswerID_IsNotNo As Boolean _
                       , TaxPreferredSavingsAccountTypeID_IsNotISA As Boolean _
                       , TaxPreferredSavingsAccountTypeID_IsNotOther As Boolean _
                       , TaxPreferredSavingsAccountTypeID_IsNotRESP As Boolean _
                       , TaxPreferredSavingsAccountTypeID_IsNotTFSA As Boolean _
                       , TaxPreferredSavingsAccountTypeID_IsRESP As Boolean _
                       , TaxPreferredSavingsAccountTypeID_IsTPSA_IsNotAnnuityContract As Boolean)
            ' Each parameter has the same name as its property. Inside the constructor the
            ' parameter hides the property, so the right-hand side is the argument; the leading
            ' underscore is what separates the field name, since Visual Basic ignores case and a
            ' name differing only in case would clash.
            _AccountHoldsYearEndCashYNAnswerID_IsNotYes = AccountHoldsYearEndCashYNAnswerID_IsNotYes
            _AccountIncludesSharesYNAnswerID_IsNotYes_IsNotISA = AccountIncludesSharesYNAnswerID_IsNotYes_IsNotISA
            _AccountOwnershipTypeID_IsNotJointAccountWithOthers = AccountOwnershipTypeID_IsNotJointAccountWithOthers
            _AccountOwnershipTypeID_IsNotSignatureAuthority = AccountOwnershipTypeID_IsNotSignatureAuthority
            _AccountOwnershipTypeID_IsSignatureAuthority = AccountOwnershipTypeID_IsSignatureAuthority
            ' Example: New State with True in the sixth position and False elsewhere stores _Add =
            ' True here, so Add reads True while Edit, in the eleventh position, reads False.
            _Add = Add
            _ClosedThisYearYNAnswerID_IsNotYes = ClosedThisYearYNAnswerID_IsNotYes
            _CountryID_IsNotCanada = CountryID_IsNotCanada
            _CountryID_IsNotUK = CountryID_IsNotUK
            _CountryID_IsNotUKOrCanada = CountryID_IsNotUKOrCanada
            _Edit = Edit
            _FBARAccountTypeID_HasNoShares = FBARAccountTypeID_HasNoShares
            _FBARAccountTypeID_HasNoSIPCriteria = FBARAccountTypeID_HasNoSIPCriteria
            _FBARAccountTypeID_IsNotBank = FBARAccountTypeID_IsNotBank
            _FBARAccountTypeID_IsNotLifeInsurance = FBARAccountTypeID_IsNotLifeInsurance
            _FBARAccountTypeID_IsNotOther = FBARAccountTypeID_IsNotOther
            _FBARAccountTypeID_IsNotPension = FBARAccountTypeID_IsNotPension
            _FBARAccountTypeID_IsNotSIP = FBARAccountTypeID_IsNotSIP
            _FBARAccountTypeID_IsNotTPSA = FBARAccountTypeID_IsNotTPSA
            ' The compound values are copied just like the simple ones; no line here combines
            ' other arguments, so passing False for FBARAccountTypeID_IsNotPension and True here
            ' still stores True.
            _FBARAccountTypeID_IsPension_CountryID_IsNotUK_IsNotMoreThanEmployer = FBARAccountTypeID_IsPension_CountryID_IsNotUK_IsNotMoreThanEmployer
            _FBARAccountTypeID_IsPension_PensionTypeID_IsNotDefinedContribution = FBARAccountTypeID_IsPension_PensionTypeID_IsNotDefinedContribution
            _FBARAccountTypeID_IsPension_SIPCriteriaYNAnswerID_IsNotNo = FBARAccountTypeID_IsPension_SIPCriteriaYNAnswerID_IsNotNo
            _FBARAccountTypeID_IsPension_UKContractBasedGroupPensionYNAnswerID_IsNotNo = FBARAccountTypeID_IsPension_UKContractBasedGroupPensionYNAnswerID_IsNotNo
            _FBARAccountTypeID_IsSIP_CountryID_IsCanada_SIPTypeID_IsNotOther = FBARAccountTypeID_IsSIP_CountryID_IsCanada_SIPTypeID_IsNotOther
            _FBARAccountTypeID_IsSIP_SIPCriteriaYNAnswerID_IsNotNo = FBARAccountTypeID_IsSIP_SIPCriteriaYNAnswerID_IsNotNo
            _FBARAccountTypeID_IsTPSA_UKCashISAYNAnswerID_IsNotNo = FBARAccountTypeID_IsTPSA_UKCashISAYNAnswerID_IsNotNo
            _HasNoAccountOwnershipTypeID = HasNoAccountOwnershipTypeID
            ' _HasNoFBARAccountTypeID is set independently of the FBARAccountTypeID flags above,
            ' so a value can say no type is present while also reporting, say,
            ' FBARAccountTypeID_IsNotBank = False.
            _HasNoFBARAccountTypeID = HasNoFBARAccountTypeID
            _HasProformaData = HasProformaData
            _InclSpouse_IsNo = InclSpouse_IsNo
            _OpenedThisYearYNAnswerID_IsNotYes = OpenedThisYearYNAnswerID_IsNotYes
            _OtherAccountMedicalYNAnswerID_IsNotYes = OtherAccountMedicalYNAnswerID_IsNotYes
            _PensionContributionTypeID_IsNotMoreThanEmployer = PensionContributionTypeID_IsNotMoreThanEmployer
            _PensionTypeID_IsNotDefinedContribution = PensionTypeID_IsNotDefinedContribution
            _TaxPreferredSavingsAccountTypeID_IsISA_UKCashISAYNAnswerID_IsNotNo = TaxPreferredSavingsAccountTypeID_IsISA_UKCashISAYNAnswerID_IsNotNo
            _TaxPreferredSavingsAccountTypeID_IsNotISA = TaxPreferredSavingsAccountTypeID_IsNotISA
            _TaxPreferredSavingsAccountTypeID_IsNotOther = TaxPreferredSavingsAccountTypeID_IsNotOther
            _TaxPreferredSavingsAccountTypeID_IsNotRESP = TaxPreferredSavingsAccountTypeID_IsNotRESP
            _TaxPreferredSavingsAccountTypeID_IsNotTFSA = TaxPreferredSavingsAccountTypeID_IsNotTFSA
            _TaxPreferredSavingsAccountTypeID_IsRESP = TaxPreferredSavingsAccountTypeID_IsRESP
            ' Visual Basic does not require a Structure constructor to assign every field, so
            ' dropping one of these lines would still compile and leave that flag at False
            ' whatever the caller passed.
            _TaxPreferredSavingsAccountTypeID_IsTPSA_IsNotAnnuityContract = TaxPreferredSavingsAccountTypeID_IsTPSA_IsNotAnnuityContract
        End Sub

#End Region

    End Structure

End Namespace
