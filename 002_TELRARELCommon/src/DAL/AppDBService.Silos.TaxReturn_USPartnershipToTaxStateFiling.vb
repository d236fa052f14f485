' Exposes a set of data-access API objects on AppDBService. Each object is built on demand from
' DBConnection.AppDbCredentials the first time its property is read, and later reads reuse it.
' Each object property has a matching read-only _IsInstantiated property that reports a Boolean
' backing flag. The object getter sets that flag to True on every read, after making sure the
' instance exists, while the flag property only reads it and creates nothing. Callers can
' therefore learn whether an object has been accessed without causing it to be built. Each pair
' has its own field and flag, so reading one object never builds another.
Imports TELRAREL.Common.DAL.Silos

Namespace DAL
Partial Public Class AppDBService

#Region "License"
#Region "Models"
#Region "ModifiedTaxReturn"
#Region "Tables"
    ''' <summary>
    ''' Reports the flag that the TaxReturn_USPartnership getter sets. Reading this property never
    ''' constructs the API, so it can be checked without creating anything for that object.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USPartnership_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_USPartnership_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily creates the TaxReturn_USPartnership API and returns the same instance afterwards. For
    ''' example, the first read finds the field Nothing, builds one API and sets the flag. A second
    ''' read skips construction and returns that same object, so two reads yield one instance.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USPartnership As TaxReturn_USPartnership.API
        Get
            ' The Nothing test is what keeps the cached instance. Without it, every read would
            ' build a fresh API, and callers holding an earlier reference would be using a
            ' different object from later callers.
            If Me._taxReturn_USPartnership Is Nothing Then
                ' DBConnection.AppDbCredentials is read only here, at construction. Once the field
                ' is set, later reads reuse the instance built with whatever credentials were
                ' current on the first read.
                Me._taxReturn_USPartnership = New TaxReturn_USPartnership.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_USPartnership_IsInstantiated = True

            ' The flag is written after construction. If the constructor throws, the flag stays
            ' False and the field stays Nothing, so the next read attempts construction again.
            Return Me._taxReturn_USPartnership
        End Get
    End Property
    ''' <summary>
    ''' Like the other flag properties, this returns False until TaxReturn_USProperty has been read
    ''' through its getter and True from then on. Reading it has no side effect.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USProperty_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_USProperty_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Creates the API from DBConnection.AppDbCredentials the first time this is read, then returns
    ''' the cached reference on every later read.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USProperty As TaxReturn_USProperty.API
        Get
            If Me._taxReturn_USProperty Is Nothing Then
                ' After a successful construction the field holds the result, so this branch is
                ' skipped on every later read of the property.
                Me._taxReturn_USProperty = New TaxReturn_USProperty.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_USProperty_IsInstantiated = True

            ' The flag is set on every read, not only on the one that creates the object. Setting
            ' True again changes nothing, because the flag only records that access has happened.
            Return Me._taxReturn_USProperty
        End Get
    End Property
    ''' <summary>
    ''' Stays False until TaxReturn_USRetirement has been read. Checking this flag leaves that API
    ''' uncreated.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USRetirement_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_USRetirement_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the shared TaxReturn_USRetirement API. All callers of this AppDBService instance
    ''' receive the same object, so any state inside it is shared among them.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USRetirement As TaxReturn_USRetirement.API
        Get
            If Me._taxReturn_USRetirement Is Nothing Then
                ' Construction runs before the flag write, so within this getter the flag becomes
                ' True only once the field holds an instance.
                Me._taxReturn_USRetirement = New TaxReturn_USRetirement.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_USRetirement_IsInstantiated = True

            Return Me._taxReturn_USRetirement
        End Get
    End Property
    ''' <summary>
    ''' Tracks only TaxReturn_USSelfEmployment. It is separate from the TaxSelfEmployment flags
    ''' further down, because each pair keeps its own field and flag.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USSelfEmployment_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_USSelfEmployment_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading this creates only the TaxReturn_USSelfEmployment API. The expense and vehicle
    ''' objects below stay unbuilt until their own properties are read.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USSelfEmployment As TaxReturn_USSelfEmployment.API
        Get
            If Me._taxReturn_USSelfEmployment Is Nothing Then
                ' If this constructor throws, the exception leaves the getter before the flag
                ' line, so TaxReturn_USSelfEmployment_IsInstantiated still reports False
                ' afterwards.
                Me._taxReturn_USSelfEmployment = New TaxReturn_USSelfEmployment.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_USSelfEmployment_IsInstantiated = True

            Return Me._taxReturn_USSelfEmployment
        End Get
    End Property
    ''' <summary>
    ''' Pure read of the expense flag. It is True after at least one read of
    ''' TaxReturn_USSelfEmploymentExpense that returned normally.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USSelfEmploymentExpense_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_USSelfEmploymentExpense_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' A caller that reads this property in two separate statements gets the identical expense API
    ''' both times, because the field is filled only once.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USSelfEmploymentExpense As TaxReturn_USSelfEmploymentExpense.API
        Get
            If Me._taxReturn_USSelfEmploymentExpense Is Nothing Then
                Me._taxReturn_USSelfEmploymentExpense = New TaxReturn_USSelfEmploymentExpense.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_USSelfEmploymentExpense_IsInstantiated = True

            Return Me._taxReturn_USSelfEmploymentExpense
        End Get
    End Property
    ''' <summary>
    ''' Reports whether the TaxReturn_USSelfEmploymentVehicle getter has been read. Reading this
    ''' flag does not trigger construction.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USSelfEmploymentVehicle_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_USSelfEmploymentVehicle_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Builds the vehicle API on first use with the current application credentials and keeps it in
    ''' its own field for all later reads.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USSelfEmploymentVehicle As TaxReturn_USSelfEmploymentVehicle.API
        Get
            If Me._taxReturn_USSelfEmploymentVehicle Is Nothing Then
                Me._taxReturn_USSelfEmploymentVehicle = New TaxReturn_USSelfEmploymentVehicle.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_USSelfEmploymentVehicle_IsInstantiated = True

            Return Me._taxReturn_USSelfEmploymentVehicle
        End Get
    End Property
    ''' <summary>
    ''' False before the first read of TaxReturn_USStudentLoan and True after it. The flag is never
    ''' reset by any code in these getters.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USStudentLoan_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_USStudentLoan_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read pays the construction cost. Later reads only test the field, set the flag and
    ''' return the cached reference.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USStudentLoan As TaxReturn_USStudentLoan.API
        Get
            If Me._taxReturn_USStudentLoan Is Nothing Then
                Me._taxReturn_USStudentLoan = New TaxReturn_USStudentLoan.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_USStudentLoan_IsInstantiated = True

            Return Me._taxReturn_USStudentLoan
        End Get
    End Property
    ''' <summary>
    ''' Flag for TaxReturn_USTaxPaid. Checking it lets a caller tell whether that API was ever
    ''' requested without creating it.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USTaxPaid_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_USTaxPaid_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Shared TaxReturn_USTaxPaid API, built once from DBConnection.AppDbCredentials. Changing the
    ''' credentials later does not rebuild it.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USTaxPaid As TaxReturn_USTaxPaid.API
        Get
            If Me._taxReturn_USTaxPaid Is Nothing Then
                Me._taxReturn_USTaxPaid = New TaxReturn_USTaxPaid.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_USTaxPaid_IsInstantiated = True

            Return Me._taxReturn_USTaxPaid
        End Get
    End Property
    ''' <summary>
    ''' Reports the access flag for TaxReturn_USTravel, with no side effect on the travel API field.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USTravel_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_USTravel_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy creation as the other properties. Only the first successful read constructs the
    ''' travel API.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USTravel As TaxReturn_USTravel.API
        Get
            If Me._taxReturn_USTravel Is Nothing Then
                Me._taxReturn_USTravel = New TaxReturn_USTravel.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_USTravel_IsInstantiated = True

            Return Me._taxReturn_USTravel
        End Get
    End Property
    ''' <summary>
    ''' True only after TaxReturn_USUnemploymentBenefit has been read and returned normally; a read
    ''' whose construction threw leaves it False.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USUnemploymentBenefit_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_USUnemploymentBenefit_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns one cached TaxReturn_USUnemploymentBenefit API per AppDBService instance. Separate
    ''' AppDBService instances each build their own.
    ''' </summary>
    Public ReadOnly Property TaxReturn_USUnemploymentBenefit As TaxReturn_USUnemploymentBenefit.API
        Get
            If Me._taxReturn_USUnemploymentBenefit Is Nothing Then
                Me._taxReturn_USUnemploymentBenefit = New TaxReturn_USUnemploymentBenefit.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_USUnemploymentBenefit_IsInstantiated = True

            Return Me._taxReturn_USUnemploymentBenefit
        End Get
    End Property
    ''' <summary>
    ''' Access flag for TaxReturn_ValidQuestionSet. Reading it does not build that API.
    ''' </summary>
    Public ReadOnly Property TaxReturn_ValidQuestionSet_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_ValidQuestionSet_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built TaxReturn_ValidQuestionSet API. The flag is written after the instance exists,
    ''' so the flag and the field agree after every successful read.
    ''' </summary>
    Public ReadOnly Property TaxReturn_ValidQuestionSet As TaxReturn_ValidQuestionSet.API
        Get
            If Me._taxReturn_ValidQuestionSet Is Nothing Then
                Me._taxReturn_ValidQuestionSet = New TaxReturn_ValidQuestionSet.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_ValidQuestionSet_IsInstantiated = True

            Return Me._taxReturn_ValidQuestionSet
        End Get
    End Property
    ''' <summary>
    ''' Reports whether the TaxReturn_VirtualCurrency getter has been read at least once.
    ''' </summary>
    Public ReadOnly Property TaxReturn_VirtualCurrency_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_VirtualCurrency_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read constructs the virtual-currency API with the current credentials. Every later
    ''' read returns that same reference unchanged.
    ''' </summary>
    Public ReadOnly Property TaxReturn_VirtualCurrency As TaxReturn_VirtualCurrency.API
        Get
            If Me._taxReturn_VirtualCurrency Is Nothing Then
                Me._taxReturn_VirtualCurrency = New TaxReturn_VirtualCurrency.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_VirtualCurrency_IsInstantiated = True

            Return Me._taxReturn_VirtualCurrency
        End Get
    End Property
    ''' <summary>
    ''' Pure read of the web-list access flag, leaving the TaxReturn_WebList field untouched.
    ''' </summary>
    Public ReadOnly Property TaxReturn_WebList_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_WebList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reuses a single TaxReturn_WebList API. Without the Nothing check above the constructor, each
    ''' read would replace the cached object.
    ''' </summary>
    Public ReadOnly Property TaxReturn_WebList As TaxReturn_WebList.API
        Get
            If Me._taxReturn_WebList Is Nothing Then
                Me._taxReturn_WebList = New TaxReturn_WebList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_WebList_IsInstantiated = True

            Return Me._taxReturn_WebList
        End Get
    End Property
    ''' <summary>
    ''' Flag for TaxReturn_WinScreenList. It is False until that getter is read, then True.
    ''' </summary>
    Public ReadOnly Property TaxReturn_WinScreenList_IsInstantiated As Boolean
        Get
            Return Me._taxReturn_WinScreenList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on first read. If construction fails, nothing is cached, so the next read tries again.
    ''' </summary>
    Public ReadOnly Property TaxReturn_WinScreenList As TaxReturn_WinScreenList.API
        Get
            If Me._taxReturn_WinScreenList Is Nothing Then
                Me._taxReturn_WinScreenList = New TaxReturn_WinScreenList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturn_WinScreenList_IsInstantiated = True

            Return Me._taxReturn_WinScreenList
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Access flag for TaxReturnComplexity. It is independent of the TaxReturnComplexity_Refresh
    ''' flag that follows.
    ''' </summary>
    Public ReadOnly Property TaxReturnComplexity_IsInstantiated As Boolean
        Get
            Return Me._taxReturnComplexity_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Creates the TaxReturnComplexity API on demand. Reading it does not create
    ''' TaxReturnComplexity_Refresh, which has its own field and flag.
    ''' </summary>
    Public ReadOnly Property TaxReturnComplexity As TaxReturnComplexity.API
        Get
            If Me._taxReturnComplexity Is Nothing Then
                Me._taxReturnComplexity = New TaxReturnComplexity.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturnComplexity_IsInstantiated = True

            Return Me._taxReturnComplexity
        End Get
    End Property
    ''' <summary>
    ''' Reports whether TaxReturnComplexity_Refresh has been read. Checking it never builds the
    ''' refresh API.
    ''' </summary>
    Public ReadOnly Property TaxReturnComplexity_Refresh_IsInstantiated As Boolean
        Get
            Return Me._taxReturnComplexity_Refresh_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. Two reads in a row return one instance, and the second read only resets
    ''' the already True flag.
    ''' </summary>
    Public ReadOnly Property TaxReturnComplexity_Refresh As TaxReturnComplexity_Refresh.API
        Get
            If Me._taxReturnComplexity_Refresh Is Nothing Then
                Me._taxReturnComplexity_Refresh = New TaxReturnComplexity_Refresh.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturnComplexity_Refresh_IsInstantiated = True

            Return Me._taxReturnComplexity_Refresh
        End Get
    End Property
    ''' <summary>
    ''' Flag for TaxReturnFile. It reads the backing field only and creates nothing.
    ''' </summary>
    Public ReadOnly Property TaxReturnFile_IsInstantiated As Boolean
        Get
            Return Me._taxReturnFile_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the shared TaxReturnFile API, constructed with DBConnection.AppDbCredentials on the
    ''' first read.
    ''' </summary>
    Public ReadOnly Property TaxReturnFile As TaxReturnFile.API
        Get
            If Me._taxReturnFile Is Nothing Then
                Me._taxReturnFile = New TaxReturnFile.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturnFile_IsInstantiated = True

            Return Me._taxReturnFile
        End Get
    End Property
    ''' <summary>
    ''' True once TaxReturnStatus has been read through its getter. Reading this flag leaves the
    ''' status API unbuilt.
    ''' </summary>
    Public ReadOnly Property TaxReturnStatus_IsInstantiated As Boolean
        Get
            Return Me._taxReturnStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Caches the TaxReturnStatus API in its field. Later reads skip construction and keep the
    ''' credentials captured the first time.
    ''' </summary>
    Public ReadOnly Property TaxReturnStatus As TaxReturnStatus.API
        Get
            If Me._taxReturnStatus Is Nothing Then
                Me._taxReturnStatus = New TaxReturnStatus.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturnStatus_IsInstantiated = True

            Return Me._taxReturnStatus
        End Get
    End Property
    ''' <summary>
    ''' Access flag for TaxReturnType, separate from the caption, country, income-type and
    ''' tax-period flags below.
    ''' </summary>
    Public ReadOnly Property TaxReturnType_IsInstantiated As Boolean
        Get
            Return Me._taxReturnType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Builds only the TaxReturnType API. The related TaxReturnType* objects below are created only
    ''' when their own properties are read.
    ''' </summary>
    Public ReadOnly Property TaxReturnType As TaxReturnType.API
        Get
            If Me._taxReturnType Is Nothing Then
                Me._taxReturnType = New TaxReturnType.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturnType_IsInstantiated = True

            Return Me._taxReturnType
        End Get
    End Property
    ''' <summary>
    ''' Reports whether TaxReturnTypeCaption has been accessed. This read has no side effect.
    ''' </summary>
    Public ReadOnly Property TaxReturnTypeCaption_IsInstantiated As Boolean
        Get
            Return Me._taxReturnTypeCaption_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One cached caption API per AppDBService instance, built on first read.
    ''' </summary>
    Public ReadOnly Property TaxReturnTypeCaption As TaxReturnTypeCaption.API
        Get
            If Me._taxReturnTypeCaption Is Nothing Then
                Me._taxReturnTypeCaption = New TaxReturnTypeCaption.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturnTypeCaption_IsInstantiated = True

            Return Me._taxReturnTypeCaption
        End Get
    End Property
    ''' <summary>
    ''' Flag for TaxReturnTypeCaption_All, tracked apart from the plain caption and caption-list
    ''' flags.
    ''' </summary>
    Public ReadOnly Property TaxReturnTypeCaption_All_IsInstantiated As Boolean
        Get
            Return Me._taxReturnTypeCaption_All_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily creates the TaxReturnTypeCaption_All API. A constructor exception leaves both the
    ''' field and the flag unset.
    ''' </summary>
    Public ReadOnly Property TaxReturnTypeCaption_All As TaxReturnTypeCaption_All.API
        Get
            If Me._taxReturnTypeCaption_All Is Nothing Then
                Me._taxReturnTypeCaption_All = New TaxReturnTypeCaption_All.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturnTypeCaption_All_IsInstantiated = True

            Return Me._taxReturnTypeCaption_All
        End Get
    End Property
    ''' <summary>
    ''' Access flag for TaxReturnTypeCaption_List. It is a pure read.
    ''' </summary>
    Public ReadOnly Property TaxReturnTypeCaption_List_IsInstantiated As Boolean
        Get
            Return Me._taxReturnTypeCaption_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the same TaxReturnTypeCaption_List instance on every read after the first.
    ''' </summary>
    Public ReadOnly Property TaxReturnTypeCaption_List As TaxReturnTypeCaption_List.API
        Get
            If Me._taxReturnTypeCaption_List Is Nothing Then
                Me._taxReturnTypeCaption_List = New TaxReturnTypeCaption_List.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturnTypeCaption_List_IsInstantiated = True

            Return Me._taxReturnTypeCaption_List
        End Get
    End Property
    ''' <summary>
    ''' True after the first normal read of TaxReturnTypeCountry. Reading this flag never constructs
    ''' it.
    ''' </summary>
    Public ReadOnly Property TaxReturnTypeCountry_IsInstantiated As Boolean
        Get
            Return Me._taxReturnTypeCountry_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Builds the country API from the current credentials the first time it is needed, then reuses
    ''' it.
    ''' </summary>
    Public ReadOnly Property TaxReturnTypeCountry As TaxReturnTypeCountry.API
        Get
            If Me._taxReturnTypeCountry Is Nothing Then
                Me._taxReturnTypeCountry = New TaxReturnTypeCountry.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturnTypeCountry_IsInstantiated = True

            Return Me._taxReturnTypeCountry
        End Get
    End Property
    ''' <summary>
    ''' Flag for TaxReturnTypeIncomeType. It is only read here and never cleared.
    ''' </summary>
    Public ReadOnly Property TaxReturnTypeIncomeType_IsInstantiated As Boolean
        Get
            Return Me._taxReturnTypeIncomeType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created income-type API. The flag is set on every read, so it records access rather
    ''' than counting how many times the object was created.
    ''' </summary>
    Public ReadOnly Property TaxReturnTypeIncomeType As TaxReturnTypeIncomeType.API
        Get
            If Me._taxReturnTypeIncomeType Is Nothing Then
                Me._taxReturnTypeIncomeType = New TaxReturnTypeIncomeType.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturnTypeIncomeType_IsInstantiated = True

            Return Me._taxReturnTypeIncomeType
        End Get
    End Property
    ''' <summary>
    ''' Reports whether TaxReturnTypeTaxPeriod has been read, without constructing it.
    ''' </summary>
    Public ReadOnly Property TaxReturnTypeTaxPeriod_IsInstantiated As Boolean
        Get
            Return Me._taxReturnTypeTaxPeriod_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Constructs the tax-period API at most once per successful first read and returns that cached
    ''' instance afterwards.
    ''' </summary>
    Public ReadOnly Property TaxReturnTypeTaxPeriod As TaxReturnTypeTaxPeriod.API
        Get
            If Me._taxReturnTypeTaxPeriod Is Nothing Then
                Me._taxReturnTypeTaxPeriod = New TaxReturnTypeTaxPeriod.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxReturnTypeTaxPeriod_IsInstantiated = True

            Return Me._taxReturnTypeTaxPeriod
        End Get
    End Property
    ''' <summary>
    ''' Access flag for TaxSelfEmployment. Each of the TaxSelfEmployment_* variants below keeps a
    ''' separate flag.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmployment_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading this builds only the TaxSelfEmployment API. The _CodeGen, _NonUS and _US variants
    ''' stay uncreated until read directly.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment As TaxSelfEmployment.API
        Get
            If Me._taxSelfEmployment Is Nothing Then
                Me._taxSelfEmployment = New TaxSelfEmployment.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmployment_IsInstantiated = True

            Return Me._taxSelfEmployment
        End Get
    End Property
    ''' <summary>
    ''' Flag for TaxSelfEmployment_CodeGen. It is a pure read of its backing field.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_CodeGen_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmployment_CodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same on-demand construction with DBConnection.AppDbCredentials, cached for later reads.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_CodeGen As TaxSelfEmployment_CodeGen.API
        Get
            If Me._taxSelfEmployment_CodeGen Is Nothing Then
                Me._taxSelfEmployment_CodeGen = New TaxSelfEmployment_CodeGen.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmployment_CodeGen_IsInstantiated = True

            Return Me._taxSelfEmployment_CodeGen
        End Get
    End Property
    ''' <summary>
    ''' Reports whether TaxSelfEmployment_NonUS has been accessed.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_NonUS_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmployment_NonUS_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Caches the NonUS self-employment API. The list and simple-list variants that follow are
    ''' separate objects with their own fields.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_NonUS As TaxSelfEmployment_NonUS.API
        Get
            If Me._taxSelfEmployment_NonUS Is Nothing Then
                Me._taxSelfEmployment_NonUS = New TaxSelfEmployment_NonUS.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmployment_NonUS_IsInstantiated = True

            Return Me._taxSelfEmployment_NonUS
        End Get
    End Property
    ''' <summary>
    ''' Access flag for TaxSelfEmployment_NonUSList, independent of the NonUS and NonUSSimpleList
    ''' flags.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_NonUSList_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmployment_NonUSList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' First read builds the NonUS list API; later reads return it unchanged.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_NonUSList As TaxSelfEmployment_NonUSList.API
        Get
            If Me._taxSelfEmployment_NonUSList Is Nothing Then
                Me._taxSelfEmployment_NonUSList = New TaxSelfEmployment_NonUSList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmployment_NonUSList_IsInstantiated = True

            Return Me._taxSelfEmployment_NonUSList
        End Get
    End Property
    ''' <summary>
    ''' Pure read of the NonUS simple-list flag.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_NonUSSimpleList_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmployment_NonUSSimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built NonUS simple-list API. A failed construction caches nothing, so the next read
    ''' retries.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_NonUSSimpleList As TaxSelfEmployment_NonUSSimpleList.API
        Get
            If Me._taxSelfEmployment_NonUSSimpleList Is Nothing Then
                Me._taxSelfEmployment_NonUSSimpleList = New TaxSelfEmployment_NonUSSimpleList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmployment_NonUSSimpleList_IsInstantiated = True

            Return Me._taxSelfEmployment_NonUSSimpleList
        End Get
    End Property
    ''' <summary>
    ''' Reports whether TaxSelfEmployment_US has been read. Reading the flag creates nothing.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_US_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmployment_US_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns one shared TaxSelfEmployment_US API, built with the credentials current on its first
    ''' read.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_US As TaxSelfEmployment_US.API
        Get
            If Me._taxSelfEmployment_US Is Nothing Then
                Me._taxSelfEmployment_US = New TaxSelfEmployment_US.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmployment_US_IsInstantiated = True

            Return Me._taxSelfEmployment_US
        End Get
    End Property
    ''' <summary>
    ''' Flag for TaxSelfEmployment_USList, tracked separately from the US and USSimpleList flags.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_USList_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmployment_USList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Two reads return one instance: the first constructs it, and the second finds the field set
    ''' and skips the constructor.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_USList As TaxSelfEmployment_USList.API
        Get
            If Me._taxSelfEmployment_USList Is Nothing Then
                Me._taxSelfEmployment_USList = New TaxSelfEmployment_USList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmployment_USList_IsInstantiated = True

            Return Me._taxSelfEmployment_USList
        End Get
    End Property
    ''' <summary>
    ''' Access flag for TaxSelfEmployment_USSimpleList.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_USSimpleList_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmployment_USSimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' On-demand US simple-list API, cached in its own field after the first successful read.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmployment_USSimpleList As TaxSelfEmployment_USSimpleList.API
        Get
            If Me._taxSelfEmployment_USSimpleList Is Nothing Then
                Me._taxSelfEmployment_USSimpleList = New TaxSelfEmployment_USSimpleList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmployment_USSimpleList_IsInstantiated = True

            Return Me._taxSelfEmployment_USSimpleList
        End Get
    End Property
    ''' <summary>
    ''' Reports whether TaxSelfEmploymentExpense has been accessed. It is independent of the _NonUS
    ''' and _US expense flags that follow.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentExpense_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Builds only the base expense API. Reading it does not create any TaxSelfEmploymentExpense_*
    ''' variant.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense As TaxSelfEmploymentExpense.API
        Get
            If Me._taxSelfEmploymentExpense Is Nothing Then
                Me._taxSelfEmploymentExpense = New TaxSelfEmploymentExpense.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentExpense_IsInstantiated = True

            Return Me._taxSelfEmploymentExpense
        End Get
    End Property
    ''' <summary>
    ''' Flag for TaxSelfEmploymentExpense_NonUS. It is a pure read.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_NonUS_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentExpense_NonUS_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created NonUS expense API, constructed once and reused.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_NonUS As TaxSelfEmploymentExpense_NonUS.API
        Get
            If Me._taxSelfEmploymentExpense_NonUS Is Nothing Then
                Me._taxSelfEmploymentExpense_NonUS = New TaxSelfEmploymentExpense_NonUS.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentExpense_NonUS_IsInstantiated = True

            Return Me._taxSelfEmploymentExpense_NonUS
        End Get
    End Property
    ''' <summary>
    ''' Access flag for the NonUS expense list.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_NonUSList_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentExpense_NonUSList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Caches the NonUS expense list API. Credentials are captured only at its construction.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_NonUSList As TaxSelfEmploymentExpense_NonUSList.API
        Get
            If Me._taxSelfEmploymentExpense_NonUSList Is Nothing Then
                Me._taxSelfEmploymentExpense_NonUSList = New TaxSelfEmploymentExpense_NonUSList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentExpense_NonUSList_IsInstantiated = True

            Return Me._taxSelfEmploymentExpense_NonUSList
        End Get
    End Property
    ''' <summary>
    ''' Reports whether TaxSelfEmploymentExpense_NonUSSimpleList has been read.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_NonUSSimpleList_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentExpense_NonUSSimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' First read constructs the API; every later read returns the cached reference and sets the
    ''' flag to True again.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_NonUSSimpleList As TaxSelfEmploymentExpense_NonUSSimpleList.API
        Get
            If Me._taxSelfEmploymentExpense_NonUSSimpleList Is Nothing Then
                Me._taxSelfEmploymentExpense_NonUSSimpleList = New TaxSelfEmploymentExpense_NonUSSimpleList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentExpense_NonUSSimpleList_IsInstantiated = True

            Return Me._taxSelfEmploymentExpense_NonUSSimpleList
        End Get
    End Property
    ''' <summary>
    ''' Flag for TaxSelfEmploymentExpense_OtherCodeGen. It reads only and creates nothing.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_OtherCodeGen_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentExpense_OtherCodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy creation. If the constructor throws, the field remains Nothing and the flag
    ''' remains False.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_OtherCodeGen As TaxSelfEmploymentExpense_OtherCodeGen.API
        Get
            If Me._taxSelfEmploymentExpense_OtherCodeGen Is Nothing Then
                Me._taxSelfEmploymentExpense_OtherCodeGen = New TaxSelfEmploymentExpense_OtherCodeGen.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentExpense_OtherCodeGen_IsInstantiated = True

            Return Me._taxSelfEmploymentExpense_OtherCodeGen
        End Get
    End Property
    ''' <summary>
    ''' Access flag for TaxSelfEmploymentExpense_US.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_US_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentExpense_US_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns the shared US expense API, built on the first read.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_US As TaxSelfEmploymentExpense_US.API
        Get
            If Me._taxSelfEmploymentExpense_US Is Nothing Then
                Me._taxSelfEmploymentExpense_US = New TaxSelfEmploymentExpense_US.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentExpense_US_IsInstantiated = True

            Return Me._taxSelfEmploymentExpense_US
        End Get
    End Property
    ''' <summary>
    ''' Reports whether the US expense list has been accessed.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_USList_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentExpense_USList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Builds the US expense list API on demand and reuses it for every later read.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_USList As TaxSelfEmploymentExpense_USList.API
        Get
            If Me._taxSelfEmploymentExpense_USList Is Nothing Then
                Me._taxSelfEmploymentExpense_USList = New TaxSelfEmploymentExpense_USList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentExpense_USList_IsInstantiated = True

            Return Me._taxSelfEmploymentExpense_USList
        End Get
    End Property
    ''' <summary>
    ''' Flag for TaxSelfEmploymentExpense_USSimpleList. It is a pure read.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_USSimpleList_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentExpense_USSimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached US expense simple-list API. The flag is set after the instance exists.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentExpense_USSimpleList As TaxSelfEmploymentExpense_USSimpleList.API
        Get
            If Me._taxSelfEmploymentExpense_USSimpleList Is Nothing Then
                Me._taxSelfEmploymentExpense_USSimpleList = New TaxSelfEmploymentExpense_USSimpleList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentExpense_USSimpleList_IsInstantiated = True

            Return Me._taxSelfEmploymentExpense_USSimpleList
        End Get
    End Property
    ''' <summary>
    ''' Access flag for TaxSelfEmploymentVehicle, separate from the vehicle variant flags below.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentVehicle_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentVehicle_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Builds only the base vehicle API. The _CodeGen, NonUS and US vehicle variants are created
    ''' only by their own getters.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentVehicle As TaxSelfEmploymentVehicle.API
        Get
            If Me._taxSelfEmploymentVehicle Is Nothing Then
                Me._taxSelfEmploymentVehicle = New TaxSelfEmploymentVehicle.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentVehicle_IsInstantiated = True

            Return Me._taxSelfEmploymentVehicle
        End Get
    End Property
    ''' <summary>
    ''' Reports whether TaxSelfEmploymentVehicle_CodeGen has been read.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentVehicle_CodeGen_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentVehicle_CodeGen_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created vehicle CodeGen API, constructed with the credentials current on its first
    ''' read.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentVehicle_CodeGen As TaxSelfEmploymentVehicle_CodeGen.API
        Get
            If Me._taxSelfEmploymentVehicle_CodeGen Is Nothing Then
                Me._taxSelfEmploymentVehicle_CodeGen = New TaxSelfEmploymentVehicle_CodeGen.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentVehicle_CodeGen_IsInstantiated = True

            Return Me._taxSelfEmploymentVehicle_CodeGen
        End Get
    End Property
    ''' <summary>
    ''' Flag for the NonUS vehicle list. It does not trigger construction.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentVehicle_NonUSList_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentVehicle_NonUSList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' First read builds the NonUS vehicle list API; later reads return that instance.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentVehicle_NonUSList As TaxSelfEmploymentVehicle_NonUSList.API
        Get
            If Me._taxSelfEmploymentVehicle_NonUSList Is Nothing Then
                Me._taxSelfEmploymentVehicle_NonUSList = New TaxSelfEmploymentVehicle_NonUSList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentVehicle_NonUSList_IsInstantiated = True

            Return Me._taxSelfEmploymentVehicle_NonUSList
        End Get
    End Property
    ''' <summary>
    ''' Access flag for TaxSelfEmploymentVehicle_NonUSSimpleList.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentVehicle_NonUSSimpleList_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentVehicle_NonUSSimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Caches the NonUS vehicle simple-list API in its own field after one successful construction.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentVehicle_NonUSSimpleList As TaxSelfEmploymentVehicle_NonUSSimpleList.API
        Get
            If Me._taxSelfEmploymentVehicle_NonUSSimpleList Is Nothing Then
                Me._taxSelfEmploymentVehicle_NonUSSimpleList = New TaxSelfEmploymentVehicle_NonUSSimpleList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentVehicle_NonUSSimpleList_IsInstantiated = True

            Return Me._taxSelfEmploymentVehicle_NonUSSimpleList
        End Get
    End Property
    ''' <summary>
    ''' Reports whether the US vehicle list has been accessed.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentVehicle_USList_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentVehicle_USList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same on-demand pattern. Two reads give one instance, and the flag is True after the first.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentVehicle_USList As TaxSelfEmploymentVehicle_USList.API
        Get
            If Me._taxSelfEmploymentVehicle_USList Is Nothing Then
                Me._taxSelfEmploymentVehicle_USList = New TaxSelfEmploymentVehicle_USList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentVehicle_USList_IsInstantiated = True

            Return Me._taxSelfEmploymentVehicle_USList
        End Get
    End Property
    ''' <summary>
    ''' Flag for TaxSelfEmploymentVehicle_USSimpleList. It is a pure read.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentVehicle_USSimpleList_IsInstantiated As Boolean
        Get
            Return Me._taxSelfEmploymentVehicle_USSimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built US vehicle simple-list API. Construction failure leaves nothing cached.
    ''' </summary>
    Public ReadOnly Property TaxSelfEmploymentVehicle_USSimpleList As TaxSelfEmploymentVehicle_USSimpleList.API
        Get
            If Me._taxSelfEmploymentVehicle_USSimpleList Is Nothing Then
                Me._taxSelfEmploymentVehicle_USSimpleList = New TaxSelfEmploymentVehicle_USSimpleList.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxSelfEmploymentVehicle_USSimpleList_IsInstantiated = True

            Return Me._taxSelfEmploymentVehicle_USSimpleList
        End Get
    End Property
    ''' <summary>
    ''' Access flag for TaxStateFiling, tracked separately from the TaxStateFiling_List flag below.
    ''' </summary>
    Public ReadOnly Property TaxStateFiling_IsInstantiated As Boolean
        Get
            Return Me._taxStateFiling_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Creates the TaxStateFiling API on first read from DBConnection.AppDbCredentials and returns
    ''' the same instance on later reads.
    ''' </summary>
    Public ReadOnly Property TaxStateFiling As TaxStateFiling.API
        Get
            If Me._taxStateFiling Is Nothing Then
                ' Runs only while the field is Nothing, so at most one successful construction
                ' happens per AppDBService instance.
                Me._taxStateFiling = New TaxStateFiling.API(DBConnection.AppDbCredentials)
            End If

            'indicate access
            Me._taxStateFiling_IsInstantiated = True

            ' By this point the flag has been set after construction, so a True flag here always
            ' accompanies a non-Nothing field.
            Return Me._taxStateFiling
        End Get
    End Property
    ''' <summary>
    ''' Reports the TaxStateFiling_List flag. Like the other flag properties, it only reads its
    ''' backing field and creates nothing.
    ''' </summary>
    Public ReadOnly Property TaxStateFiling_List_IsInstantiated As Boolean
        Get
            Return Me._taxStateFiling_List_IsInstantiated
        End Get
    End Property
#End Region
#End Region
#End Region
End Class
End Namespace
