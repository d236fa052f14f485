' Exposes a set of lazily created silo API objects on AppDBService: one read-only property per
' silo, plus a companion Boolean that reports whether that property has been read. Each object
' getter checks its backing field and builds a new API from DBConnection.AppDbCredentials only
' when the field is Nothing. It then marks the matching flag True and returns the cached instance,
' so later reads on the same AppDBService get the same object back. The flag getters only read
' state and build nothing, so code can ask whether a silo was touched without creating one. Within
' these members a flag only moves from False to True.
Namespace DAL
Partial Public Class AppDBService

    ''' <summary>
    ''' Builds the API on first read and caches it. Every read, including the first, sets the
    ''' matching instantiated flag. Example: the first call finds the field Nothing, constructs the
    ''' API, sets the flag and returns it; a second call skips construction and returns the same
    ''' reference.
    ''' </summary>
    Public ReadOnly Property TaxDependentProvider_SimpleList As Silos.TaxDependentProvider_SimpleList.API
        Get
            ' This Nothing test is the only guard against building a second instance. If the field
            ' is cleared to Nothing, the next read quietly creates a fresh API with the current
            ' credentials.
            If _taxDependentProvider_SimpleList Is Nothing Then
                ' DBConnection.AppDbCredentials is read here and nowhere else in the getter, so it
                ' is consulted once per build. Later reads return the cached object without
                ' looking at the credentials again.
                _taxDependentProvider_SimpleList = New Silos.TaxDependentProvider_SimpleList.API(DBConnection.AppDbCredentials)
            End If

            ' The flag is set after construction and after the If block. If the API constructor
            ' throws, the field stays Nothing, this line is not reached, and the next read tries
            ' the build again.
            _taxDependentProvider_SimpleList_IsInstantiated = True
            Return _taxDependentProvider_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Reports whether TaxDependentProvider_TSJTypeCodeGen has been read at least once. Reading
    ''' this flag does not create the API, so it can be checked freely.
    ''' </summary>
    Public ReadOnly Property TaxDependentProvider_TSJTypeCodeGen_IsInstantiated As Boolean
        Get
            Return _taxDependentProvider_TSJTypeCodeGen_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Same lazy-build pattern: the API is created once from the shared credentials and then handed
    ''' back on every later read.
    ''' </summary>
    Public ReadOnly Property TaxDependentProvider_TSJTypeCodeGen As Silos.TaxDependentProvider_TSJTypeCodeGen.API
        Get
            If _taxDependentProvider_TSJTypeCodeGen Is Nothing Then
                _taxDependentProvider_TSJTypeCodeGen = New Silos.TaxDependentProvider_TSJTypeCodeGen.API(DBConnection.AppDbCredentials)
            End If

            ' Assigned on every read, not only the first. This is harmless because the only value
            ' written is True, so repeated reads leave it unchanged.
            _taxDependentProvider_TSJTypeCodeGen_IsInstantiated = True
            Return _taxDependentProvider_TSJTypeCodeGen
        End Get
    End Property

    ''' <summary>
    ''' Returns the TaxDividend flag as it stands. Before the TaxDividend getter has been read, this
    ''' is whatever value the field started with, because nothing here sets it.
    ''' </summary>
    Public ReadOnly Property TaxDividend_IsInstantiated As Boolean
        Get
            Return _taxDividend_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Creates the TaxDividend API on first access only. A caller holding the returned reference
    ''' shares it with every other caller of this AppDBService.
    ''' </summary>
    Public ReadOnly Property TaxDividend As Silos.TaxDividend.API
        Get
            If _taxDividend Is Nothing Then
                _taxDividend = New Silos.TaxDividend.API(DBConnection.AppDbCredentials)
            End If

            ' VB identifiers are case-insensitive, so _TaxDividend_IsInstantiated written here is
            ' the same field that TaxDividend_IsInstantiated returns as
            ' _taxDividend_IsInstantiated.
            _TaxDividend_IsInstantiated = True
            Return _taxDividend
        End Get
    End Property

    ''' <summary>
    ''' Reads the CodeGen flag without touching the TaxDividend_CodeGen object itself.
    ''' </summary>
    Public ReadOnly Property TaxDividend_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxDividend_CodeGen_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' TaxDividend_CodeGen has its own backing field, separate from TaxDividend. Reading one getter
    ''' never builds or flags the other.
    ''' </summary>
    Public ReadOnly Property TaxDividend_CodeGen As Silos.TaxDividend_CodeGen.API
        Get
            If _taxDividend_CodeGen Is Nothing Then
                _taxDividend_CodeGen = New Silos.TaxDividend_CodeGen.API(DBConnection.AppDbCredentials)
            End If

            ' Marks the CodeGen silo as used. A check through TaxDividend_CodeGen_IsInstantiated
            ' sees True from this point on.
            _TaxDividend_CodeGen_IsInstantiated = True
            Return _taxDividend_CodeGen
        End Get
    End Property

    ''' <summary>
    ''' Flag for the NonUS silo. It becomes True only after TaxDividend_NonUS has been read.
    ''' </summary>
    Public ReadOnly Property TaxDividend_NonUS_IsInstantiated As Boolean
        Get
            Return _taxDividend_NonUS_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The NonUS, NonUSList and NonUSSimpleList getters each own a separate field and flag. Reading
    ''' one of them leaves the other two unbuilt and unflagged.
    ''' </summary>
    Public ReadOnly Property TaxDividend_NonUS As Silos.TaxDividend_NonUS.API
        Get
            If _taxDividend_NonUS Is Nothing Then
                _taxDividend_NonUS = New Silos.TaxDividend_NonUS.API(DBConnection.AppDbCredentials)
            End If

            _TaxDividend_NonUS_IsInstantiated = True
            Return _taxDividend_NonUS
        End Get
    End Property

    ''' <summary>
    ''' Reports whether TaxDividend_NonUSList has been read, without causing the list API to be
    ''' constructed.
    ''' </summary>
    Public ReadOnly Property TaxDividend_NonUSList_IsInstantiated As Boolean
        Get
            Return _taxDividend_NonUSList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the NonUSList API lazily from the shared credentials. Later reads return the cached
    ''' instance.
    ''' </summary>
    Public ReadOnly Property TaxDividend_NonUSList As Silos.TaxDividend_NonUSList.API
        Get
            If _taxDividend_NonUSList Is Nothing Then
                _taxDividend_NonUSList = New Silos.TaxDividend_NonUSList.API(DBConnection.AppDbCredentials)
            End If

            _TaxDividend_NonUSList_IsInstantiated = True
            Return _taxDividend_NonUSList
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxDividend_NonUSSimpleList. It is independent of the NonUS and NonUSList flags
    ''' above.
    ''' </summary>
    Public ReadOnly Property TaxDividend_NonUSSimpleList_IsInstantiated As Boolean
        Get
            Return _taxDividend_NonUSSimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructs the NonUSSimpleList API on first read. If its constructor fails, the field stays
    ''' Nothing and the build is retried on the next read.
    ''' </summary>
    Public ReadOnly Property TaxDividend_NonUSSimpleList As Silos.TaxDividend_NonUSSimpleList.API
        Get
            If _taxDividend_NonUSSimpleList Is Nothing Then
                _taxDividend_NonUSSimpleList = New Silos.TaxDividend_NonUSSimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxDividend_NonUSSimpleList_IsInstantiated = True
            Return _taxDividend_NonUSSimpleList
        End Get
    End Property

    ''' <summary>
    ''' Flags are per property. Example: after reading only TaxDividend_US, this flag is True while
    ''' TaxDividend_USList_IsInstantiated keeps its earlier value.
    ''' </summary>
    Public ReadOnly Property TaxDividend_US_IsInstantiated As Boolean
        Get
            Return _taxDividend_US_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Same check-build-flag-return sequence as the other getters, keyed on _taxDividend_US.
    ''' </summary>
    Public ReadOnly Property TaxDividend_US As Silos.TaxDividend_US.API
        Get
            If _taxDividend_US Is Nothing Then
                _taxDividend_US = New Silos.TaxDividend_US.API(DBConnection.AppDbCredentials)
            End If

            _TaxDividend_US_IsInstantiated = True
            Return _taxDividend_US
        End Get
    End Property

    ''' <summary>
    ''' Reads the USList flag. Checking it has no side effect on the USList API.
    ''' </summary>
    Public ReadOnly Property TaxDividend_USList_IsInstantiated As Boolean
        Get
            Return _taxDividend_USList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The USList API is created once per AppDBService and reused by all later reads of this
    ''' property.
    ''' </summary>
    Public ReadOnly Property TaxDividend_USList As Silos.TaxDividend_USList.API
        Get
            If _taxDividend_USList Is Nothing Then
                _taxDividend_USList = New Silos.TaxDividend_USList.API(DBConnection.AppDbCredentials)
            End If

            _TaxDividend_USList_IsInstantiated = True
            Return _taxDividend_USList
        End Get
    End Property

    ''' <summary>
    ''' Flag for the USSimpleList silo. It is set only by the getter that follows.
    ''' </summary>
    Public ReadOnly Property TaxDividend_USSimpleList_IsInstantiated As Boolean
        Get
            Return _taxDividend_USSimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily builds the USSimpleList API. The credentials are read only when the field is still
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property TaxDividend_USSimpleList As Silos.TaxDividend_USSimpleList.API
        Get
            If _taxDividend_USSimpleList Is Nothing Then
                _taxDividend_USSimpleList = New Silos.TaxDividend_USSimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxDividend_USSimpleList_IsInstantiated = True
            Return _taxDividend_USSimpleList
        End Get
    End Property

    ''' <summary>
    ''' Reading TaxEmployer_IsInstantiated before TaxEmployer returns the flag's starting value.
    ''' Among these members, only the TaxEmployer getter sets it to True.
    ''' </summary>
    Public ReadOnly Property TaxEmployer_IsInstantiated As Boolean
        Get
            Return _taxEmployer_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' No setter is declared, so callers cannot swap in another TaxEmployer API. The instance comes
    ''' only from the lazy build inside this getter.
    ''' </summary>
    Public ReadOnly Property TaxEmployer As Silos.TaxEmployer.API
        Get
            If _taxEmployer Is Nothing Then
                _taxEmployer = New Silos.TaxEmployer.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmployer_IsInstantiated = True
            Return _taxEmployer
        End Get
    End Property

    ''' <summary>
    ''' Reports use of TaxEmployer_CodeGen. It does not reflect whether TaxEmployer itself was read.
    ''' </summary>
    Public ReadOnly Property TaxEmployer_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxEmployer_CodeGen_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the TaxEmployer CodeGen API on demand. It is a separate object from TaxEmployer with
    ''' its own field and flag.
    ''' </summary>
    Public ReadOnly Property TaxEmployer_CodeGen As Silos.TaxEmployer_CodeGen.API
        Get
            If _taxEmployer_CodeGen Is Nothing Then
                _taxEmployer_CodeGen = New Silos.TaxEmployer_CodeGen.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmployer_CodeGen_IsInstantiated = True
            Return _taxEmployer_CodeGen
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxEmployer_List. Querying it creates nothing.
    ''' </summary>
    Public ReadOnly Property TaxEmployer_List_IsInstantiated As Boolean
        Get
            Return _taxEmployer_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Creates the TaxEmployer_List API on first read and returns the cached one afterwards.
    ''' </summary>
    Public ReadOnly Property TaxEmployer_List As Silos.TaxEmployer_List.API
        Get
            If _taxEmployer_List Is Nothing Then
                _taxEmployer_List = New Silos.TaxEmployer_List.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmployer_List_IsInstantiated = True
            Return _taxEmployer_List
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxEmployer_SimpleList. It moves to True on the first read of that property.
    ''' </summary>
    Public ReadOnly Property TaxEmployer_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxEmployer_SimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the TaxEmployer_SimpleList API lazily. Two reads in a row return the same reference.
    ''' </summary>
    Public ReadOnly Property TaxEmployer_SimpleList As Silos.TaxEmployer_SimpleList.API
        Get
            If _taxEmployer_SimpleList Is Nothing Then
                _taxEmployer_SimpleList = New Silos.TaxEmployer_SimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmployer_SimpleList_IsInstantiated = True
            Return _taxEmployer_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Reports whether TaxEmployment has been read at least once on this AppDBService.
    ''' </summary>
    Public ReadOnly Property TaxEmployment_IsInstantiated As Boolean
        Get
            Return _taxEmployment_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Every silo here is built from the same DBConnection.AppDbCredentials value. The getters
    ''' differ only in which Silos type they construct and which field and flag they use.
    ''' </summary>
    Public ReadOnly Property TaxEmployment As Silos.TaxEmployment.API
        Get
            If _taxEmployment Is Nothing Then
                _taxEmployment = New Silos.TaxEmployment.API(DBConnection.AppDbCredentials)
            End If

            ' Set even when the API already existed, so the flag's meaning is "read at least
            ' once", not "built on this call".
            _TaxEmployment_IsInstantiated = True
            Return _taxEmployment
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxEmployment_CodeGen. Reading it does not build that API.
    ''' </summary>
    Public ReadOnly Property TaxEmployment_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxEmployment_CodeGen_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructs the TaxEmployment CodeGen API. Afterwards the cached field is returned.
    ''' </summary>
    Public ReadOnly Property TaxEmployment_CodeGen As Silos.TaxEmployment_CodeGen.API
        Get
            If _taxEmployment_CodeGen Is Nothing Then
                _taxEmployment_CodeGen = New Silos.TaxEmployment_CodeGen.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmployment_CodeGen_IsInstantiated = True
            Return _taxEmployment_CodeGen
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxEmployment_List. It changes only through the getter below.
    ''' </summary>
    Public ReadOnly Property TaxEmployment_List_IsInstantiated As Boolean
        Get
            Return _taxEmployment_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the TaxEmployment_List API on first access. Later accesses skip the constructor.
    ''' </summary>
    Public ReadOnly Property TaxEmployment_List As Silos.TaxEmployment_List.API
        Get
            If _taxEmployment_List Is Nothing Then
                _taxEmployment_List = New Silos.TaxEmployment_List.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmployment_List_IsInstantiated = True
            Return _taxEmployment_List
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxEmployment_SimpleList. It keeps its starting value until the property is read.
    ''' </summary>
    Public ReadOnly Property TaxEmployment_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxEmployment_SimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Same lazy pattern: construct when the field is Nothing, flag, then return the cached API.
    ''' </summary>
    Public ReadOnly Property TaxEmployment_SimpleList As Silos.TaxEmployment_SimpleList.API
        Get
            If _taxEmployment_SimpleList Is Nothing Then
                _taxEmployment_SimpleList = New Silos.TaxEmployment_SimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmployment_SimpleList_IsInstantiated = True
            Return _taxEmployment_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Reports whether the TaxEmploymentStockOption silo has been read, without creating it.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_IsInstantiated As Boolean
        Get
            Return _taxEmploymentStockOption_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the base TaxEmploymentStockOption API. The NonUS and US variants below have their own
    ''' fields and are not created by this read.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption As Silos.TaxEmploymentStockOption.API
        Get
            If _taxEmploymentStockOption Is Nothing Then
                _taxEmploymentStockOption = New Silos.TaxEmploymentStockOption.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmploymentStockOption_IsInstantiated = True
            Return _taxEmploymentStockOption
        End Get
    End Property

    ''' <summary>
    ''' Flag for the NonUS stock option silo. It is set only after TaxEmploymentStockOption_NonUS is
    ''' read.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_NonUS_IsInstantiated As Boolean
        Get
            Return _taxEmploymentStockOption_NonUS_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Example of a failing build: if the constructor throws on the first read, the exception
    ''' leaves the getter, the field is still Nothing and the flag is not set; a later read repeats
    ''' the construction.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_NonUS As Silos.TaxEmploymentStockOption_NonUS.API
        Get
            If _taxEmploymentStockOption_NonUS Is Nothing Then
                _taxEmploymentStockOption_NonUS = New Silos.TaxEmploymentStockOption_NonUS.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmploymentStockOption_NonUS_IsInstantiated = True
            Return _taxEmploymentStockOption_NonUS
        End Get
    End Property

    ''' <summary>
    ''' Flag for the NonUSList stock option silo. Checking it has no side effects.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_NonUSList_IsInstantiated As Boolean
        Get
            Return _taxEmploymentStockOption_NonUSList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Creates the NonUSList stock option API once and returns that same instance on later reads.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_NonUSList As Silos.TaxEmploymentStockOption_NonUSList.API
        Get
            If _taxEmploymentStockOption_NonUSList Is Nothing Then
                _taxEmploymentStockOption_NonUSList = New Silos.TaxEmploymentStockOption_NonUSList.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmploymentStockOption_NonUSList_IsInstantiated = True
            Return _taxEmploymentStockOption_NonUSList
        End Get
    End Property

    ''' <summary>
    ''' Flag for the NonUSSimpleList stock option silo.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_NonUSSimpleList_IsInstantiated As Boolean
        Get
            Return _taxEmploymentStockOption_NonUSSimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily builds the NonUSSimpleList stock option API from the shared credentials.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_NonUSSimpleList As Silos.TaxEmploymentStockOption_NonUSSimpleList.API
        Get
            If _taxEmploymentStockOption_NonUSSimpleList Is Nothing Then
                _taxEmploymentStockOption_NonUSSimpleList = New Silos.TaxEmploymentStockOption_NonUSSimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmploymentStockOption_NonUSSimpleList_IsInstantiated = True
            Return _taxEmploymentStockOption_NonUSSimpleList
        End Get
    End Property

    ''' <summary>
    ''' Flag for the US stock option silo. It is independent of the NonUS flags above.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_US_IsInstantiated As Boolean
        Get
            Return _taxEmploymentStockOption_US_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the US stock option API on first read. The cached reference is returned afterwards.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_US As Silos.TaxEmploymentStockOption_US.API
        Get
            If _taxEmploymentStockOption_US Is Nothing Then
                _taxEmploymentStockOption_US = New Silos.TaxEmploymentStockOption_US.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmploymentStockOption_US_IsInstantiated = True
            Return _taxEmploymentStockOption_US
        End Get
    End Property

    ''' <summary>
    ''' Flag for the USList stock option silo.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_USList_IsInstantiated As Boolean
        Get
            Return _taxEmploymentStockOption_USList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Creates the USList stock option API lazily. A second read returns the identical object.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_USList As Silos.TaxEmploymentStockOption_USList.API
        Get
            If _taxEmploymentStockOption_USList Is Nothing Then
                _taxEmploymentStockOption_USList = New Silos.TaxEmploymentStockOption_USList.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmploymentStockOption_USList_IsInstantiated = True
            Return _taxEmploymentStockOption_USList
        End Get
    End Property

    ''' <summary>
    ''' Flag for the USSimpleList stock option silo. Only the getter below sets it True.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_USSimpleList_IsInstantiated As Boolean
        Get
            Return _taxEmploymentStockOption_USSimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructs the USSimpleList stock option API.
    ''' </summary>
    Public ReadOnly Property TaxEmploymentStockOption_USSimpleList As Silos.TaxEmploymentStockOption_USSimpleList.API
        Get
            If _taxEmploymentStockOption_USSimpleList Is Nothing Then
                _taxEmploymentStockOption_USSimpleList = New Silos.TaxEmploymentStockOption_USSimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxEmploymentStockOption_USSimpleList_IsInstantiated = True
            Return _taxEmploymentStockOption_USSimpleList
        End Get
    End Property

    ''' <summary>
    ''' Reports whether TaxExpense was read. The FEIE, NonUS and US expense getters below keep their
    ''' own flags.
    ''' </summary>
    Public ReadOnly Property TaxExpense_IsInstantiated As Boolean
        Get
            Return _taxExpense_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the base TaxExpense API on demand and caches it in _taxExpense.
    ''' </summary>
    Public ReadOnly Property TaxExpense As Silos.TaxExpense.API
        Get
            If _taxExpense Is Nothing Then
                _taxExpense = New Silos.TaxExpense.API(DBConnection.AppDbCredentials)
            End If

            _TaxExpense_IsInstantiated = True
            Return _taxExpense
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxExpense_FEIEExpenseSimpleList. Reading it creates nothing.
    ''' </summary>
    Public ReadOnly Property TaxExpense_FEIEExpenseSimpleList_IsInstantiated As Boolean
        Get
            Return _taxExpense_FEIEExpenseSimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructs the FEIEExpenseSimpleList API the first time it is read.
    ''' </summary>
    Public ReadOnly Property TaxExpense_FEIEExpenseSimpleList As Silos.TaxExpense_FEIEExpenseSimpleList.API
        Get
            If _taxExpense_FEIEExpenseSimpleList Is Nothing Then
                _taxExpense_FEIEExpenseSimpleList = New Silos.TaxExpense_FEIEExpenseSimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxExpense_FEIEExpenseSimpleList_IsInstantiated = True
            Return _taxExpense_FEIEExpenseSimpleList
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxExpense_FEIEList.
    ''' </summary>
    Public ReadOnly Property TaxExpense_FEIEList_IsInstantiated As Boolean
        Get
            Return _taxExpense_FEIEList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the FEIEList API lazily. It is separate from the FEIEExpenseSimpleList object above.
    ''' </summary>
    Public ReadOnly Property TaxExpense_FEIEList As Silos.TaxExpense_FEIEList.API
        Get
            If _taxExpense_FEIEList Is Nothing Then
                _taxExpense_FEIEList = New Silos.TaxExpense_FEIEList.API(DBConnection.AppDbCredentials)
            End If

            _TaxExpense_FEIEList_IsInstantiated = True
            Return _taxExpense_FEIEList
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxExpense_NonUSExpenseSimpleList.
    ''' </summary>
    Public ReadOnly Property TaxExpense_NonUSExpenseSimpleList_IsInstantiated As Boolean
        Get
            Return _taxExpense_NonUSExpenseSimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily creates the NonUSExpenseSimpleList API from the shared credentials.
    ''' </summary>
    Public ReadOnly Property TaxExpense_NonUSExpenseSimpleList As Silos.TaxExpense_NonUSExpenseSimpleList.API
        Get
            If _taxExpense_NonUSExpenseSimpleList Is Nothing Then
                _taxExpense_NonUSExpenseSimpleList = New Silos.TaxExpense_NonUSExpenseSimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxExpense_NonUSExpenseSimpleList_IsInstantiated = True
            Return _taxExpense_NonUSExpenseSimpleList
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxExpense_NonUSList. It stays at its starting value until that getter runs.
    ''' </summary>
    Public ReadOnly Property TaxExpense_NonUSList_IsInstantiated As Boolean
        Get
            Return _taxExpense_NonUSList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the NonUSList expense API once; later reads return the cached one.
    ''' </summary>
    Public ReadOnly Property TaxExpense_NonUSList As Silos.TaxExpense_NonUSList.API
        Get
            If _taxExpense_NonUSList Is Nothing Then
                _taxExpense_NonUSList = New Silos.TaxExpense_NonUSList.API(DBConnection.AppDbCredentials)
            End If

            _TaxExpense_NonUSList_IsInstantiated = True
            Return _taxExpense_NonUSList
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxExpense_USExpenseSimpleList.
    ''' </summary>
    Public ReadOnly Property TaxExpense_USExpenseSimpleList_IsInstantiated As Boolean
        Get
            Return _taxExpense_USExpenseSimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructs the USExpenseSimpleList API on first access.
    ''' </summary>
    Public ReadOnly Property TaxExpense_USExpenseSimpleList As Silos.TaxExpense_USExpenseSimpleList.API
        Get
            If _taxExpense_USExpenseSimpleList Is Nothing Then
                _taxExpense_USExpenseSimpleList = New Silos.TaxExpense_USExpenseSimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxExpense_USExpenseSimpleList_IsInstantiated = True
            Return _taxExpense_USExpenseSimpleList
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxExpense_USList.
    ''' </summary>
    Public ReadOnly Property TaxExpense_USList_IsInstantiated As Boolean
        Get
            Return _taxExpense_USList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily builds the USList expense API. Repeated reads share one instance.
    ''' </summary>
    Public ReadOnly Property TaxExpense_USList As Silos.TaxExpense_USList.API
        Get
            If _taxExpense_USList Is Nothing Then
                _taxExpense_USList = New Silos.TaxExpense_USList.API(DBConnection.AppDbCredentials)
            End If

            _TaxExpense_USList_IsInstantiated = True
            Return _taxExpense_USList
        End Get
    End Property

    ''' <summary>
    ''' Reports whether TaxFBAR was read. It is unaffected by reads of the CalcTotals, CodeGen, List
    ''' or SimpleList getters.
    ''' </summary>
    Public ReadOnly Property TaxFBAR_IsInstantiated As Boolean
        Get
            Return _taxFBAR_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the base TaxFBAR API on first read and caches it.
    ''' </summary>
    Public ReadOnly Property TaxFBAR As Silos.TaxFBAR.API
        Get
            If _taxFBAR Is Nothing Then
                _taxFBAR = New Silos.TaxFBAR.API(DBConnection.AppDbCredentials)
            End If

            _TaxFBAR_IsInstantiated = True
            Return _taxFBAR
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxFBAR_CalcTotals. Checking it does not construct the API.
    ''' </summary>
    Public ReadOnly Property TaxFBAR_CalcTotals_IsInstantiated As Boolean
        Get
            Return _taxFBAR_CalcTotals_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Creates the TaxFBAR_CalcTotals API lazily, using the same credentials as every other silo
    ''' here.
    ''' </summary>
    Public ReadOnly Property TaxFBAR_CalcTotals As Silos.TaxFBAR_CalcTotals.API
        Get
            If _taxFBAR_CalcTotals Is Nothing Then
                _taxFBAR_CalcTotals = New Silos.TaxFBAR_CalcTotals.API(DBConnection.AppDbCredentials)
            End If

            _TaxFBAR_CalcTotals_IsInstantiated = True
            Return _taxFBAR_CalcTotals
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxFBAR_CodeGen.
    ''' </summary>
    Public ReadOnly Property TaxFBAR_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxFBAR_CodeGen_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the TaxFBAR CodeGen API on demand.
    ''' </summary>
    Public ReadOnly Property TaxFBAR_CodeGen As Silos.TaxFBAR_CodeGen.API
        Get
            If _taxFBAR_CodeGen Is Nothing Then
                _taxFBAR_CodeGen = New Silos.TaxFBAR_CodeGen.API(DBConnection.AppDbCredentials)
            End If

            _TaxFBAR_CodeGen_IsInstantiated = True
            Return _taxFBAR_CodeGen
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxFBAR_List.
    ''' </summary>
    Public ReadOnly Property TaxFBAR_List_IsInstantiated As Boolean
        Get
            Return _taxFBAR_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily creates the TaxFBAR_List API and returns the same object on later reads.
    ''' </summary>
    Public ReadOnly Property TaxFBAR_List As Silos.TaxFBAR_List.API
        Get
            If _taxFBAR_List Is Nothing Then
                _taxFBAR_List = New Silos.TaxFBAR_List.API(DBConnection.AppDbCredentials)
            End If

            _TaxFBAR_List_IsInstantiated = True
            Return _taxFBAR_List
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxFBAR_SimpleList.
    ''' </summary>
    Public ReadOnly Property TaxFBAR_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxFBAR_SimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructs the TaxFBAR_SimpleList API on first access.
    ''' </summary>
    Public ReadOnly Property TaxFBAR_SimpleList As Silos.TaxFBAR_SimpleList.API
        Get
            If _taxFBAR_SimpleList Is Nothing Then
                _taxFBAR_SimpleList = New Silos.TaxFBAR_SimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxFBAR_SimpleList_IsInstantiated = True
            Return _taxFBAR_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Reports whether TaxFileBy was read. This silo has a single getter and flag here.
    ''' </summary>
    Public ReadOnly Property TaxFileBy_IsInstantiated As Boolean
        Get
            Return _taxFileBy_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the TaxFileBy API lazily from the shared credentials.
    ''' </summary>
    Public ReadOnly Property TaxFileBy As Silos.TaxFileBy.API
        Get
            If _taxFileBy Is Nothing Then
                _taxFileBy = New Silos.TaxFileBy.API(DBConnection.AppDbCredentials)
            End If

            _TaxFileBy_IsInstantiated = True
            Return _taxFileBy
        End Get
    End Property

    ''' <summary>
    ''' Reports whether the base TaxGift silo was read. The FromCorp, FromPerson, ToPerson and
    ''' TSJTypeCodeGen getters keep their own flags.
    ''' </summary>
    Public ReadOnly Property TaxGift_IsInstantiated As Boolean
        Get
            Return _taxGift_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the TaxGift API on first read and reuses it afterwards.
    ''' </summary>
    Public ReadOnly Property TaxGift As Silos.TaxGift.API
        Get
            If _taxGift Is Nothing Then
                _taxGift = New Silos.TaxGift.API(DBConnection.AppDbCredentials)
            End If

            _TaxGift_IsInstantiated = True
            Return _taxGift
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxGift_CodeGen.
    ''' </summary>
    Public ReadOnly Property TaxGift_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxGift_CodeGen_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructs the TaxGift CodeGen API.
    ''' </summary>
    Public ReadOnly Property TaxGift_CodeGen As Silos.TaxGift_CodeGen.API
        Get
            If _taxGift_CodeGen Is Nothing Then
                _taxGift_CodeGen = New Silos.TaxGift_CodeGen.API(DBConnection.AppDbCredentials)
            End If

            _TaxGift_CodeGen_IsInstantiated = True
            Return _taxGift_CodeGen
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxGift_FromCorp.
    ''' </summary>
    Public ReadOnly Property TaxGift_FromCorp_IsInstantiated As Boolean
        Get
            Return _taxGift_FromCorp_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the FromCorp gift API on demand. Its List and SimpleList companions are not created
    ''' by this read.
    ''' </summary>
    Public ReadOnly Property TaxGift_FromCorp As Silos.TaxGift_FromCorp.API
        Get
            If _taxGift_FromCorp Is Nothing Then
                _taxGift_FromCorp = New Silos.TaxGift_FromCorp.API(DBConnection.AppDbCredentials)
            End If

            _TaxGift_FromCorp_IsInstantiated = True
            Return _taxGift_FromCorp
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxGift_FromCorpList.
    ''' </summary>
    Public ReadOnly Property TaxGift_FromCorpList_IsInstantiated As Boolean
        Get
            Return _taxGift_FromCorpList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Creates the FromCorpList API once per AppDBService.
    ''' </summary>
    Public ReadOnly Property TaxGift_FromCorpList As Silos.TaxGift_FromCorpList.API
        Get
            If _taxGift_FromCorpList Is Nothing Then
                _taxGift_FromCorpList = New Silos.TaxGift_FromCorpList.API(DBConnection.AppDbCredentials)
            End If

            _TaxGift_FromCorpList_IsInstantiated = True
            Return _taxGift_FromCorpList
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxGift_FromCorpSimpleList.
    ''' </summary>
    Public ReadOnly Property TaxGift_FromCorpSimpleList_IsInstantiated As Boolean
        Get
            Return _taxGift_FromCorpSimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily builds the FromCorpSimpleList API.
    ''' </summary>
    Public ReadOnly Property TaxGift_FromCorpSimpleList As Silos.TaxGift_FromCorpSimpleList.API
        Get
            If _taxGift_FromCorpSimpleList Is Nothing Then
                _taxGift_FromCorpSimpleList = New Silos.TaxGift_FromCorpSimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxGift_FromCorpSimpleList_IsInstantiated = True
            Return _taxGift_FromCorpSimpleList
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxGift_FromPerson.
    ''' </summary>
    Public ReadOnly Property TaxGift_FromPerson_IsInstantiated As Boolean
        Get
            Return _taxGift_FromPerson_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the FromPerson gift API on first read. It is unrelated to the ToPerson field further
    ''' down.
    ''' </summary>
    Public ReadOnly Property TaxGift_FromPerson As Silos.TaxGift_FromPerson.API
        Get
            If _taxGift_FromPerson Is Nothing Then
                _taxGift_FromPerson = New Silos.TaxGift_FromPerson.API(DBConnection.AppDbCredentials)
            End If

            _TaxGift_FromPerson_IsInstantiated = True
            Return _taxGift_FromPerson
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxGift_FromPersonList.
    ''' </summary>
    Public ReadOnly Property TaxGift_FromPersonList_IsInstantiated As Boolean
        Get
            Return _taxGift_FromPersonList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily creates the FromPersonList API.
    ''' </summary>
    Public ReadOnly Property TaxGift_FromPersonList As Silos.TaxGift_FromPersonList.API
        Get
            If _taxGift_FromPersonList Is Nothing Then
                _taxGift_FromPersonList = New Silos.TaxGift_FromPersonList.API(DBConnection.AppDbCredentials)
            End If

            _TaxGift_FromPersonList_IsInstantiated = True
            Return _taxGift_FromPersonList
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxGift_FromPersonSimpleList.
    ''' </summary>
    Public ReadOnly Property TaxGift_FromPersonSimpleList_IsInstantiated As Boolean
        Get
            Return _taxGift_FromPersonSimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructs the FromPersonSimpleList API on first access.
    ''' </summary>
    Public ReadOnly Property TaxGift_FromPersonSimpleList As Silos.TaxGift_FromPersonSimpleList.API
        Get
            If _taxGift_FromPersonSimpleList Is Nothing Then
                _taxGift_FromPersonSimpleList = New Silos.TaxGift_FromPersonSimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxGift_FromPersonSimpleList_IsInstantiated = True
            Return _taxGift_FromPersonSimpleList
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxGift_ToPerson.
    ''' </summary>
    Public ReadOnly Property TaxGift_ToPerson_IsInstantiated As Boolean
        Get
            Return _taxGift_ToPerson_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the ToPerson gift API lazily and caches it.
    ''' </summary>
    Public ReadOnly Property TaxGift_ToPerson As Silos.TaxGift_ToPerson.API
        Get
            If _taxGift_ToPerson Is Nothing Then
                _taxGift_ToPerson = New Silos.TaxGift_ToPerson.API(DBConnection.AppDbCredentials)
            End If

            _TaxGift_ToPerson_IsInstantiated = True
            Return _taxGift_ToPerson
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxGift_ToPersonList.
    ''' </summary>
    Public ReadOnly Property TaxGift_ToPersonList_IsInstantiated As Boolean
        Get
            Return _taxGift_ToPersonList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Creates the ToPersonList API once and returns it on every later read.
    ''' </summary>
    Public ReadOnly Property TaxGift_ToPersonList As Silos.TaxGift_ToPersonList.API
        Get
            If _taxGift_ToPersonList Is Nothing Then
                _taxGift_ToPersonList = New Silos.TaxGift_ToPersonList.API(DBConnection.AppDbCredentials)
            End If

            _TaxGift_ToPersonList_IsInstantiated = True
            Return _taxGift_ToPersonList
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxGift_ToPersonSimpleList.
    ''' </summary>
    Public ReadOnly Property TaxGift_ToPersonSimpleList_IsInstantiated As Boolean
        Get
            Return _taxGift_ToPersonSimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily builds the ToPersonSimpleList API.
    ''' </summary>
    Public ReadOnly Property TaxGift_ToPersonSimpleList As Silos.TaxGift_ToPersonSimpleList.API
        Get
            If _taxGift_ToPersonSimpleList Is Nothing Then
                _taxGift_ToPersonSimpleList = New Silos.TaxGift_ToPersonSimpleList.API(DBConnection.AppDbCredentials)
            End If

            _TaxGift_ToPersonSimpleList_IsInstantiated = True
            Return _taxGift_ToPersonSimpleList
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxGift_TSJTypeCodeGen. It is separate from TaxDependentProvider_TSJTypeCodeGen's
    ''' flag.
    ''' </summary>
    Public ReadOnly Property TaxGift_TSJTypeCodeGen_IsInstantiated As Boolean
        Get
            Return _taxGift_TSJTypeCodeGen_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the TaxGift TSJTypeCodeGen API on demand from the shared credentials.
    ''' </summary>
    Public ReadOnly Property TaxGift_TSJTypeCodeGen As Silos.TaxGift_TSJTypeCodeGen.API
        Get
            If _taxGift_TSJTypeCodeGen Is Nothing Then
                _taxGift_TSJTypeCodeGen = New Silos.TaxGift_TSJTypeCodeGen.API(DBConnection.AppDbCredentials)
            End If

            _TaxGift_TSJTypeCodeGen_IsInstantiated = True
            Return _taxGift_TSJTypeCodeGen
        End Get
    End Property

    ''' <summary>
    ''' Reports whether TaxHomeHistory was read, without constructing it.
    ''' </summary>
    Public ReadOnly Property TaxHomeHistory_IsInstantiated As Boolean
        Get
            Return _taxHomeHistory_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the TaxHomeHistory API on first read and caches it in _taxHomeHistory.
    ''' </summary>
    Public ReadOnly Property TaxHomeHistory As Silos.TaxHomeHistory.API
        Get
            If _taxHomeHistory Is Nothing Then
                _taxHomeHistory = New Silos.TaxHomeHistory.API(DBConnection.AppDbCredentials)
            End If

            _TaxHomeHistory_IsInstantiated = True
            Return _taxHomeHistory
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxHomeHistory_CodeGen.
    ''' </summary>
    Public ReadOnly Property TaxHomeHistory_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxHomeHistory_CodeGen_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructs the TaxHomeHistory CodeGen API.
    ''' </summary>
    Public ReadOnly Property TaxHomeHistory_CodeGen As Silos.TaxHomeHistory_CodeGen.API
        Get
            If _taxHomeHistory_CodeGen Is Nothing Then
                _taxHomeHistory_CodeGen = New Silos.TaxHomeHistory_CodeGen.API(DBConnection.AppDbCredentials)
            End If

            _TaxHomeHistory_CodeGen_IsInstantiated = True
            Return _taxHomeHistory_CodeGen
        End Get
    End Property

    ''' <summary>
    ''' Flag for TaxHomeHistory_List. It is set only by the final getter.
    ''' </summary>
    Public ReadOnly Property TaxHomeHistory_List_IsInstantiated As Boolean
        Get
            Return _taxHomeHistory_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Creates the TaxHomeHistory_List API on first access.
    ''' </summary>
    Public ReadOnly Property TaxHomeHistory_List As Silos.TaxHomeHistory_List.API
        Get
            If _taxHomeHistory_List Is Nothing Then
                _taxHomeHistory_List = New Silos.TaxHomeHistory_List.API(DBConnection.AppDbCredentials)
            End If

            _TaxHomeHistory_List_IsInstantiated = True
            ' Returns the cached list API. Because the flag was set just above,
            ' TaxHomeHistory_List_IsInstantiated reads True from here on.
            Return _taxHomeHistory_List
        End Get
    End Property

End Class
End Namespace
