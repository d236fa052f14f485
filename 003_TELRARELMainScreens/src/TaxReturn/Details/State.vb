' Holds a fixed snapshot of 30 Boolean conditions for one tax return on the details screen. The
' flags cover whether the screen is adding or editing, which TaxReturnStatusID and
' CCHExportStatusID conditions hold, and which ...YNAnswerID values are not Yes. All values come
' in through the single constructor, are stored in private fields and are read back through
' read-only properties, so once built a State does not change. Being a Structure, it is copied on
' assignment and when passed by value. The flags are independent: no rule here ties one to
' another.
Namespace TaxReturn.Details
    ''' <summary>
    ''' Because nothing can update a State in place, callers who need a different combination must
    ''' construct a new one. A default instance, from New State() or Nothing, has every flag False,
    ''' which means neither Add nor Edit.
    ''' </summary>
    Public Structure State
        ''' <summary>
        ''' Thirty positional parameters of the same Boolean type mean the compiler cannot catch two
        ''' arguments passed in swapped order. Calling with named arguments (Add:=..., Edit:=...)
        ''' ties each value to its flag. The parameters are in alphabetical order of their names,
        ''' not grouped by meaning, and inserting a new one in that order shifts every positional
        ''' caller.
        ''' </summary>
        Sub New(ByVal Add As Boolean,
                    ByVal CapitalGainYNAnswerID_IsNotYes As Boolean,
                    ByVal CCHExportStatusID_HasNoError As Boolean,
                    ByVal CCHExportStatusID_IsExportFailed As Boolean,
                    ByVal CCHExportStatusID_IsExportSuccess As Boolean,
                    ByVal CCHExportStatusID_IsExportWithWarning As Boolean,
                    ByVal CCHExportStatusID_IsReadyToSendToCCH As Boolean,
                    ByVal Edit As Boolean,
                    ByVal FBARYNAnswerID_IsNotYes As Boolean,
                    ByVal FilingStatusIDComboBox_IsNotMarriedFilingJointly As Boolean,
                    ByVal Form3520YNAnswerID_IsNotYes As Boolean,
                    ByVal Form5471YNAnswerID_IsNotYes As Boolean,
                    ByVal Form8621YNAnswerID_IsNotYes As Boolean,
                    ByVal Form8858YNAnswerID_IsNotYes As Boolean,
                    ByVal Form8865YNAnswerID_IsNotYes As Boolean,
                    ByVal Form8938YNAnswerID_IsNotYes As Boolean,
                    ByVal HasNoMaritalStatus As Boolean,
                    ByVal IsNotValidNationality As Boolean,
                    ByVal NotCCHExportStatusID_IsAllExportSuccess As Boolean,
                    ByVal RentalPropertyYNAnswerID_IsNotYes As Boolean,
                    ByVal SelfEmploymentYNAnswerID_IsNotYes As Boolean,
                    ByVal TaxReturnStatusID_IsCancelled As Boolean,
                    ByVal TaxReturnStatusID_IsComplete As Boolean,
                    ByVal TaxReturnStatusID_IsFFEligibilityReview As Boolean,
                    ByVal TaxReturnStatusID_IsFrontLoadReviewPassed As Boolean,
                    ByVal TaxReturnStatusID_IsFrontLoadReviewRequired As Boolean,
                    ByVal TaxReturnStatusID_IsInFrontLoadReview As Boolean,
                    ByVal TaxReturnStatusID_IsOpen As Boolean,
                    ByVal TaxReturnStatusID_IsProformaPending As Boolean,
                    ByVal TaxReturnStatusID_IsRejected As Boolean)
            ' Inside the constructor the parameters shadow the properties of the same name, so the
            ' underscore-prefixed fields are what must be assigned here. Writing Add = Add would
            ' only assign the parameter to itself.
            _Add = Add
            _CapitalGainYNAnswerID_IsNotYes = CapitalGainYNAnswerID_IsNotYes
            ' HasNoError and the four export outcome flags after it are stored as given. The
            ' struct accepts any combination, for example ExportWithWarning and HasNoError both
            ' True, and leaves their consistency to the caller.
            _CCHExportStatusID_HasNoError = CCHExportStatusID_HasNoError
            _CCHExportStatusID_IsExportFailed = CCHExportStatusID_IsExportFailed
            _CCHExportStatusID_IsExportSuccess = CCHExportStatusID_IsExportSuccess
            _CCHExportStatusID_IsExportWithWarning = CCHExportStatusID_IsExportWithWarning
            _CCHExportStatusID_IsReadyToSendToCCH = CCHExportStatusID_IsReadyToSendToCCH
            _Edit = Edit
            _FBARYNAnswerID_IsNotYes = FBARYNAnswerID_IsNotYes
            _FilingStatusIDComboBox_IsNotMarriedFilingJointly = FilingStatusIDComboBox_IsNotMarriedFilingJointly
            _Form3520YNAnswerID_IsNotYes = Form3520YNAnswerID_IsNotYes
            _Form5471YNAnswerID_IsNotYes = Form5471YNAnswerID_IsNotYes
            _Form8621YNAnswerID_IsNotYes = Form8621YNAnswerID_IsNotYes
            _Form8858YNAnswerID_IsNotYes = Form8858YNAnswerID_IsNotYes
            _Form8865YNAnswerID_IsNotYes = Form8865YNAnswerID_IsNotYes
            _Form8938YNAnswerID_IsNotYes = Form8938YNAnswerID_IsNotYes
            _HasNoMaritalStatus = HasNoMaritalStatus
            _IsNotValidNationality = IsNotValidNationality
            ' The name is negated: True means the export status is not all-success. Code reading
            ' it as a success flag must invert it.
            _NotCCHExportStatusID_IsAllExportSuccess = NotCCHExportStatusID_IsAllExportSuccess
            _RentalPropertyYNAnswerID_IsNotYes = RentalPropertyYNAnswerID_IsNotYes
            _SelfEmploymentYNAnswerID_IsNotYes = SelfEmploymentYNAnswerID_IsNotYes
            _TaxReturnStatusID_IsCancelled = TaxReturnStatusID_IsCancelled
            _TaxReturnStatusID_IsComplete = TaxReturnStatusID_IsComplete
            _TaxReturnStatusID_IsFFEligibilityReview = TaxReturnStatusID_IsFFEligibilityReview
            _TaxReturnStatusID_IsFrontLoadReviewPassed = TaxReturnStatusID_IsFrontLoadReviewPassed
            _TaxReturnStatusID_IsFrontLoadReviewRequired = TaxReturnStatusID_IsFrontLoadReviewRequired
            _TaxReturnStatusID_IsInFrontLoadReview = TaxReturnStatusID_IsInFrontLoadReview
            _TaxReturnStatusID_IsOpen = TaxReturnStatusID_IsOpen
            _TaxReturnStatusID_IsProformaPending = TaxReturnStatusID_IsProformaPending
            _TaxReturnStatusID_IsRejected = TaxReturnStatusID_IsRejected
        End Sub
        ''' <summary>
        ''' Only the constructor assigns these fields. They carry no ReadOnly modifier, so it is the
        ''' absence of any other writer inside the structure that keeps an instance fixed after
        ''' construction.
        ''' </summary>
        Private _Add As Boolean
        Private _CapitalGainYNAnswerID_IsNotYes As Boolean
        Private _CCHExportStatusID_HasNoError As Boolean
        Private _CCHExportStatusID_IsExportFailed As Boolean
        Private _CCHExportStatusID_IsExportSuccess As Boolean
        Private _CCHExportStatusID_IsExportWithWarning As Boolean
        Private _CCHExportStatusID_IsReadyToSendToCCH As Boolean
        Private _Edit As Boolean
        Private _FBARYNAnswerID_IsNotYes As Boolean
        Private _FilingStatusIDComboBox_IsNotMarriedFilingJointly As Boolean
        Private _Form3520YNAnswerID_IsNotYes As Boolean
        Private _Form5471YNAnswerID_IsNotYes As Boolean
        Private _Form8621YNAnswerID_IsNotYes As Boolean
        Private _Form8858YNAnswerID_IsNotYes As Boolean
        Private _Form8865YNAnswerID_IsNotYes As Boolean
        Private _Form8938YNAnswerID_IsNotYes As Boolean
        ''' <summary>
        ''' These two flags are phrased negatively, so True marks a missing marital status or a
        ''' nationality that is not valid, not a present or valid one.
        ''' </summary>
        Private _HasNoMaritalStatus As Boolean
        Private _IsNotValidNationality As Boolean
        Private _NotCCHExportStatusID_IsAllExportSuccess As Boolean
        Private _RentalPropertyYNAnswerID_IsNotYes As Boolean
        Private _SelfEmploymentYNAnswerID_IsNotYes As Boolean
        Private _TaxReturnStatusID_IsCancelled As Boolean
        Private _TaxReturnStatusID_IsComplete As Boolean
        Private _TaxReturnStatusID_IsFFEligibilityReview As Boolean
        Private _TaxReturnStatusID_IsFrontLoadReviewPassed As Boolean
        Private _TaxReturnStatusID_IsFrontLoadReviewRequired As Boolean
        Private _TaxReturnStatusID_IsInFrontLoadReview As Boolean
        Private _TaxReturnStatusID_IsOpen As Boolean
        Private _TaxReturnStatusID_IsProformaPending As Boolean
        Private _TaxReturnStatusID_IsRejected As Boolean
        ''' <summary>
        ''' Each property returns its backing field with no computation. A read therefore always
        ''' gives back exactly the value passed to the constructor.
        ''' </summary>
        Public ReadOnly Property Add As Boolean
            Get
                Return _Add
            End Get
        End Property
        ''' <summary>
        ''' Only one Boolean is kept per ...YNAnswerID, so a State cannot tell an answer that is not
        ''' Yes because it is No from one that is not Yes because it is absent.
        ''' </summary>
        Public ReadOnly Property CapitalGainYNAnswerID_IsNotYes As Boolean
            Get
                Return _CapitalGainYNAnswerID_IsNotYes
            End Get
        End Property
        Public ReadOnly Property CCHExportStatusID_HasNoError As Boolean
            Get
                Return _CCHExportStatusID_HasNoError
            End Get
        End Property
        Public ReadOnly Property CCHExportStatusID_IsExportFailed As Boolean
            Get
                Return _CCHExportStatusID_IsExportFailed
            End Get
        End Property
        Public ReadOnly Property CCHExportStatusID_IsExportSuccess As Boolean
            Get
                Return _CCHExportStatusID_IsExportSuccess
            End Get
        End Property
        Public ReadOnly Property CCHExportStatusID_IsExportWithWarning As Boolean
            Get
                Return _CCHExportStatusID_IsExportWithWarning
            End Get
        End Property
        Public ReadOnly Property CCHExportStatusID_IsReadyToSendToCCH As Boolean
            Get
                Return _CCHExportStatusID_IsReadyToSendToCCH
            End Get
        End Property
        ''' <summary>
        ''' Add and Edit are separate flags, and nothing checks that exactly one is True. A default
        ''' State has both False.
        ''' </summary>
        Public ReadOnly Property Edit As Boolean
            Get
                Return _Edit
            End Get
        End Property
        Public ReadOnly Property FBARYNAnswerID_IsNotYes As Boolean
            Get
                Return _FBARYNAnswerID_IsNotYes
            End Get
        End Property
        ''' <summary>
        ''' Unlike its neighbors, this flag is named after the combo box rather than a stored ID. It
        ''' still holds only the Boolean the caller computed, with no link to the control itself.
        ''' </summary>
        Public ReadOnly Property FilingStatusIDComboBox_IsNotMarriedFilingJointly As Boolean
            Get
                Return _FilingStatusIDComboBox_IsNotMarriedFilingJointly
            End Get
        End Property
        Public ReadOnly Property Form3520YNAnswerID_IsNotYes As Boolean
            Get
                Return _Form3520YNAnswerID_IsNotYes
            End Get
        End Property
        Public ReadOnly Property Form5471YNAnswerID_IsNotYes As Boolean
            Get
                Return _Form5471YNAnswerID_IsNotYes
            End Get
        End Property
        Public ReadOnly Property Form8621YNAnswerID_IsNotYes As Boolean
            Get
                Return _Form8621YNAnswerID_IsNotYes
            End Get
        End Property
        Public ReadOnly Property Form8858YNAnswerID_IsNotYes As Boolean
            Get
                Return _Form8858YNAnswerID_IsNotYes
            End Get
        End Property
        Public ReadOnly Property Form8865YNAnswerID_IsNotYes As Boolean
            Get
                Return _Form8865YNAnswerID_IsNotYes
            End Get
        End Property
        Public ReadOnly Property Form8938YNAnswerID_IsNotYes As Boolean
            Get
                Return _Form8938YNAnswerID_IsNotYes
            End Get
        End Property
        Public ReadOnly Property HasNoMaritalStatus As Boolean
            Get
                Return _HasNoMaritalStatus
            End Get
        End Property
        Public ReadOnly Property IsNotValidNationality As Boolean
            Get
                Return _IsNotValidNationality
            End Get
        End Property
        ''' <summary>
        ''' This flag is the negated form. For example, Not
        ''' state.NotCCHExportStatusID_IsAllExportSuccess is True exactly when the caller reported
        ''' that all exports succeeded.
        ''' </summary>
        Public ReadOnly Property NotCCHExportStatusID_IsAllExportSuccess As Boolean
            Get
                Return _NotCCHExportStatusID_IsAllExportSuccess
            End Get
        End Property
        Public ReadOnly Property RentalPropertyYNAnswerID_IsNotYes As Boolean
            Get
                Return _RentalPropertyYNAnswerID_IsNotYes
            End Get
        End Property
        Public ReadOnly Property SelfEmploymentYNAnswerID_IsNotYes As Boolean
            Get
                Return _SelfEmploymentYNAnswerID_IsNotYes
            End Get
        End Property
        ''' <summary>
        ''' Nine TaxReturnStatusID_Is... flags start here. Nothing in the struct enforces that only
        ''' one of them is True, so code that branches on them can rely on exclusivity only if
        ''' whoever builds the State guarantees it.
        ''' </summary>
        Public ReadOnly Property TaxReturnStatusID_IsCancelled As Boolean
            Get
                Return _TaxReturnStatusID_IsCancelled
            End Get
        End Property
        Public ReadOnly Property TaxReturnStatusID_IsComplete As Boolean
            Get
                Return _TaxReturnStatusID_IsComplete
            End Get
        End Property
        Public ReadOnly Property TaxReturnStatusID_IsFFEligibilityReview As Boolean
            Get
                Return _TaxReturnStatusID_IsFFEligibilityReview
            End Get
        End Property
        Public ReadOnly Property TaxReturnStatusID_IsFrontLoadReviewPassed As Boolean
            Get
                Return _TaxReturnStatusID_IsFrontLoadReviewPassed
            End Get
        End Property
        Public ReadOnly Property TaxReturnStatusID_IsFrontLoadReviewRequired As Boolean
            Get
                Return _TaxReturnStatusID_IsFrontLoadReviewRequired
            End Get
        End Property
        Public ReadOnly Property TaxReturnStatusID_IsInFrontLoadReview As Boolean
            Get
                Return _TaxReturnStatusID_IsInFrontLoadReview
            End Get
        End Property
        Public ReadOnly Property TaxReturnStatusID_IsOpen As Boolean
            Get
                Return _TaxReturnStatusID_IsOpen
            End Get
        End Property
        Public ReadOnly Property TaxReturnStatusID_IsProformaPending As Boolean
            Get
                Return _TaxReturnStatusID_IsProformaPending
            End Get
        End Property
        ''' <summary>
        ''' This is the last flag. Adding another flag needs changes in four places that must stay
        ''' in step: a constructor parameter, a backing field, the assignment in the constructor and
        ''' a property like this one.
        ''' </summary>
        Public ReadOnly Property TaxReturnStatusID_IsRejected As Boolean
            Get
                Return _TaxReturnStatusID_IsRejected
            End Get
        End Property
    End Structure
End Namespace
