' Exposes one data-access object per tax-return section on AppDBService, each built on first read
' and then reused for the life of the service instance. Every section has a getter that, when its
' backing field is Nothing, builds a new Silos.<section>.API from DBConnection.AppDbCredentials,
' sets a matching flag to True and returns the field. A companion read-only property reports that
' flag without creating anything. The fields and flags are state held by the service instance, so
' all callers of one AppDBService get the same object per section. Sections can be opened in any
' order, and opening one leaves every other section untouched.
Imports TELRAREL.Common.BLL

Namespace DAL
  Partial Public Class AppDBService

#Region " Tax Return Silo Properties: TaxReturn_M-U"

    ''' <summary>
    ''' The marital-status section follows the lazy pattern used throughout this region: the first
    ''' read builds the API object, and later reads on the same AppDBService reuse it.
    ''' </summary>
    Public ReadOnly Property TaxReturn_MaritalStatus As Silos.TaxReturn_MaritalStatus.API
      Get
        ' DBConnection.AppDbCredentials is passed only on this first construction. Once the field
        ' is set, later reads go straight past this line without consulting the credentials again
        ' for this section.
        If _taxReturn_MaritalStatus Is Nothing Then _taxReturn_MaritalStatus = New Silos.TaxReturn_MaritalStatus.API(DBConnection.AppDbCredentials)
        ' This assignment comes after the construction on purpose. If the constructor throws, the
        ' exception reaches the caller first, so the flag is never set and the field stays Nothing
        ' for a later retry.
        _taxReturn_MaritalStatus_IsInstantiated = True
        ' Returns the cached object. Two reads in a row, for example to run two separate queries,
        ' hand back the same instance rather than building a second one.
        Return _taxReturn_MaritalStatus
      End Get
    End Property

    ''' <summary>
    ''' Nothing until TaxReturn_Nationality is first read. After that it always refers to the same
    ''' instance for this service.
    ''' </summary>
    ' Private _taxReturn_Nationality As Silos.TaxReturn_Nationality.API ' repeat: declared in AppDBService.vb
    ''' <summary>
    ''' Reading this flag never creates the API object, so callers can test whether the section was
    ''' used without opening it. It is True only after TaxReturn_Nationality has been read without
    ''' its constructor failing.
    ''' </summary>
    Public ReadOnly Property TaxReturn_Nationality_IsInstantiated As Boolean
      Get
        ' None of the getters in this region ever set this flag back to False. Once a read of
        ' TaxReturn_Nationality completes, the flag stays True as far as these members go.
        Return _taxReturn_Nationality_IsInstantiated
      End Get
    End Property

    ''' <summary>
    ''' The Nationality object has its own field and flag, separate from every other section.
    ''' Reading this property never creates the marital-status API or any other section's API.
    ''' </summary>
    Public ReadOnly Property TaxReturn_Nationality As Silos.TaxReturn_Nationality.API
      Get
        ' Traced: the first read finds the field Nothing and constructs the object. The second
        ' read finds it set and skips straight to the flag assignment, so construction runs once
        ' per service instance.
        If _taxReturn_Nationality Is Nothing Then _taxReturn_Nationality = New Silos.TaxReturn_Nationality.API(DBConnection.AppDbCredentials)
        ' This runs on every read, not only the first. Assigning True when the flag is already
        ' True changes nothing, so the flag means "read at least once".
        _taxReturn_Nationality_IsInstantiated = True
        Return _taxReturn_Nationality
      End Get
    End Property

    ' Private _taxReturn_NonUSCapitalGainNonProperty As Silos.TaxReturn_NonUSCapitalGainNonProperty.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSCapitalGainNonProperty_IsInstantiated As Boolean
      Get
        ' The flag tells whether this section has been opened on this service. A caller can
        ' therefore act only on sections that were actually used, without forcing the creation of
        ' the ones that were not.
        Return _taxReturn_NonUSCapitalGainNonProperty_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSCapitalGainNonProperty As Silos.TaxReturn_NonUSCapitalGainNonProperty.API
      Get
        ' If the constructor throws here, _taxReturn_NonUSCapitalGainNonProperty is never
        ' assigned. The next read of this property then calls the constructor again instead of
        ' returning a stored object.
        If _taxReturn_NonUSCapitalGainNonProperty Is Nothing Then _taxReturn_NonUSCapitalGainNonProperty = New Silos.TaxReturn_NonUSCapitalGainNonProperty.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSCapitalGainNonProperty_IsInstantiated = True
        ' After a normal return the result is never Nothing, because New either yields an object
        ' or throws. Callers can use it directly without a null check.
        Return _taxReturn_NonUSCapitalGainNonProperty
      End Get
    End Property

    ' Private _taxReturn_NonUSCompany As Silos.TaxReturn_NonUSCompany.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSCompany_IsInstantiated As Boolean
      Get
        ' This is a plain read of the Boolean with no side effect. Checking it on a fresh service
        ' returns False and leaves the NonUSCompany field unset.
        Return _taxReturn_NonUSCompany_IsInstantiated
      End Get
    End Property

    ''' <summary>
    ''' Each section property owns its own field-and-flag pair. Reading TaxReturn_NonUSCompany has
    ''' no effect on the neighbouring non-US sections, whose objects are created only by their own
    ''' getters.
    ''' </summary>
    Public ReadOnly Property TaxReturn_NonUSCompany As Silos.TaxReturn_NonUSCompany.API
      Get
        ' The test is a reference check with Is Nothing. The object is rebuilt only when the field
        ' holds no object at all, never because of any value inside the object.
        If _taxReturn_NonUSCompany Is Nothing Then _taxReturn_NonUSCompany = New Silos.TaxReturn_NonUSCompany.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSCompany_IsInstantiated = True
        Return _taxReturn_NonUSCompany
      End Get
    End Property

    ' Private _taxReturn_NonUSDividend As Silos.TaxReturn_NonUSDividend.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSDividend_IsInstantiated As Boolean
      Get
        ' This stays False until a read of TaxReturn_NonUSDividend completes on this service.
        ' Reading this flag itself never changes it.
        Return _taxReturn_NonUSDividend_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSDividend As Silos.TaxReturn_NonUSDividend.API
      Get
        ' Worked example: a service that reads TaxReturn_NonUSDividend three times constructs one
        ' API, assigns the flag three times and returns the same reference each time.
        If _taxReturn_NonUSDividend Is Nothing Then _taxReturn_NonUSDividend = New Silos.TaxReturn_NonUSDividend.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSDividend_IsInstantiated = True
        Return _taxReturn_NonUSDividend
      End Get
    End Property

    ' Private _taxReturn_NonUSEmployerPension As Silos.TaxReturn_NonUSEmployerPension.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSEmployerPension_IsInstantiated As Boolean
      Get
        ' Once the flag reads True, the employer-pension field has been assigned by the getter
        ' below. A False value only means that getter has not yet completed a read.
        Return _taxReturn_NonUSEmployerPension_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSEmployerPension As Silos.TaxReturn_NonUSEmployerPension.API
      Get
        ' The credentials argument is evaluated only when the field is Nothing. Any exception
        ' raised while reading DBConnection.AppDbCredentials can therefore occur only on a read
        ' that finds the field unset.
        If _taxReturn_NonUSEmployerPension Is Nothing Then _taxReturn_NonUSEmployerPension = New Silos.TaxReturn_NonUSEmployerPension.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSEmployerPension_IsInstantiated = True
        ' The returned reference is the stored field. Any state the object holds is shared by
        ' every later caller of this property on the same service.
        Return _taxReturn_NonUSEmployerPension
      End Get
    End Property

    ' Private _taxReturn_NonUSEmployment As Silos.TaxReturn_NonUSEmployment.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSEmployment_IsInstantiated As Boolean
      Get
        ' Reading this flag does not depend on the NonUSEmploymentIncome flag below. The two
        ' sections are tracked independently even though their names overlap.
        Return _taxReturn_NonUSEmployment_IsInstantiated
      End Get
    End Property

    ''' <summary>
    ''' The property is ReadOnly with no setter. Callers cannot replace the cached NonUSEmployment
    ''' object through it; they can only trigger its one-time creation.
    ''' </summary>
    Public ReadOnly Property TaxReturn_NonUSEmployment As Silos.TaxReturn_NonUSEmployment.API
      Get
        ' The If is on a single line, so only the assignment is conditional. The flag assignment
        ' and the Return below run on every read.
        If _taxReturn_NonUSEmployment Is Nothing Then _taxReturn_NonUSEmployment = New Silos.TaxReturn_NonUSEmployment.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSEmployment_IsInstantiated = True
        Return _taxReturn_NonUSEmployment
      End Get
    End Property

    ' Private _taxReturn_NonUSEmploymentIncome As Silos.TaxReturn_NonUSEmploymentIncome.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSEmploymentIncome_IsInstantiated As Boolean
      Get
        ' True here says nothing about TaxReturn_NonUSEmployment. Each flag is set only by its own
        ' getter.
        Return _taxReturn_NonUSEmploymentIncome_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSEmploymentIncome As Silos.TaxReturn_NonUSEmploymentIncome.API
      Get
        ' The new object is stored in the field before anything else uses it. Later reads within
        ' the same service find the field set and reuse this instance.
        If _taxReturn_NonUSEmploymentIncome Is Nothing Then _taxReturn_NonUSEmploymentIncome = New Silos.TaxReturn_NonUSEmploymentIncome.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSEmploymentIncome_IsInstantiated = True
        Return _taxReturn_NonUSEmploymentIncome
      End Get
    End Property

    ' Private _taxReturn_NonUSEmploymentStockOption As Silos.TaxReturn_NonUSEmploymentStockOption.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSEmploymentStockOption_IsInstantiated As Boolean
      Get
        ' This is a side-effect-free check of whether the stock-option section was opened. It does
        ' not build the API object.
        Return _taxReturn_NonUSEmploymentStockOption_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSEmploymentStockOption As Silos.TaxReturn_NonUSEmploymentStockOption.API
      Get
        ' A service that never reads this property never builds a NonUSEmploymentStockOption API
        ' object and never reads the credentials for it.
        If _taxReturn_NonUSEmploymentStockOption Is Nothing Then _taxReturn_NonUSEmploymentStockOption = New Silos.TaxReturn_NonUSEmploymentStockOption.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSEmploymentStockOption_IsInstantiated = True
        Return _taxReturn_NonUSEmploymentStockOption
      End Get
    End Property

    ' Private _taxReturn_NonUSFund As Silos.TaxReturn_NonUSFund.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSFund_IsInstantiated As Boolean
      Get
        ' Since the getter below sets this flag on every read, the value is True from the first
        ' completed read onward, whatever number of reads follow.
        Return _taxReturn_NonUSFund_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSFund As Silos.TaxReturn_NonUSFund.API
      Get
        ' If construction fails, both the field and the flag keep their previous values (Nothing
        ' and False). The service is left exactly as before the failed read.
        If _taxReturn_NonUSFund Is Nothing Then _taxReturn_NonUSFund = New Silos.TaxReturn_NonUSFund.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSFund_IsInstantiated = True
        ' The same reference is returned on every read of this service, so code holding a
        ' reference from an earlier read and code reading now work on one object.
        Return _taxReturn_NonUSFund
      End Get
    End Property

    ' Private _taxReturn_NonUSInterest As Silos.TaxReturn_NonUSInterest.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSInterest_IsInstantiated As Boolean
      Get
        ' This gives a read-only view of the interest section's flag. Testing it costs nothing and
        ' never touches DBConnection.
        Return _taxReturn_NonUSInterest_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSInterest As Silos.TaxReturn_NonUSInterest.API
      Get
        ' The order of reads across sections does not matter. This object is created on the first
        ' read of this property regardless of which other sections were opened before it.
        If _taxReturn_NonUSInterest Is Nothing Then _taxReturn_NonUSInterest = New Silos.TaxReturn_NonUSInterest.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSInterest_IsInstantiated = True
        Return _taxReturn_NonUSInterest
      End Get
    End Property

    ' Private _taxReturn_NonUSPartnership As Silos.TaxReturn_NonUSPartnership.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSPartnership_IsInstantiated As Boolean
      Get
        ' This is False on a new service and becomes True only through the
        ' TaxReturn_NonUSPartnership getter below.
        Return _taxReturn_NonUSPartnership_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSPartnership As Silos.TaxReturn_NonUSPartnership.API
      Get
        ' DBConnection.AppDbCredentials is read at this point only when the field is Nothing.
        ' Steady-state reads skip it entirely.
        If _taxReturn_NonUSPartnership Is Nothing Then _taxReturn_NonUSPartnership = New Silos.TaxReturn_NonUSPartnership.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSPartnership_IsInstantiated = True
        Return _taxReturn_NonUSPartnership
      End Get
    End Property

    ' Private _taxReturn_NonUSPrivatePension As Silos.TaxReturn_NonUSPrivatePension.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSPrivatePension_IsInstantiated As Boolean
      Get
        ' Reading this flag leaves _taxReturn_NonUSPrivatePension untouched, whatever its state.
        Return _taxReturn_NonUSPrivatePension_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSPrivatePension As Silos.TaxReturn_NonUSPrivatePension.API
      Get
        ' Traced: the first read creates the object and sets the flag. A read after a constructor
        ' exception finds the field still Nothing and tries again.
        If _taxReturn_NonUSPrivatePension Is Nothing Then _taxReturn_NonUSPrivatePension = New Silos.TaxReturn_NonUSPrivatePension.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSPrivatePension_IsInstantiated = True
        Return _taxReturn_NonUSPrivatePension
      End Get
    End Property

    ' Private _taxReturn_NonUSSelfEmployment As Silos.TaxReturn_NonUSSelfEmployment.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSSelfEmployment_IsInstantiated As Boolean
      Get
        ' This is tracked apart from the Expense and Vehicle self-employment sections, so True
        ' here does not imply either of those objects exists.
        Return _taxReturn_NonUSSelfEmployment_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSSelfEmployment As Silos.TaxReturn_NonUSSelfEmployment.API
      Get
        ' Opening this section does not open TaxReturn_NonUSSelfEmploymentExpense or
        ' TaxReturn_NonUSSelfEmploymentVehicle. Each one builds its own API object only when its
        ' own property is read.
        If _taxReturn_NonUSSelfEmployment Is Nothing Then _taxReturn_NonUSSelfEmployment = New Silos.TaxReturn_NonUSSelfEmployment.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSSelfEmployment_IsInstantiated = True
        Return _taxReturn_NonUSSelfEmployment
      End Get
    End Property

    ' Private _taxReturn_NonUSSelfEmploymentExpense As Silos.TaxReturn_NonUSSelfEmploymentExpense.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSSelfEmploymentExpense_IsInstantiated As Boolean
      Get
        ' The flag covers only the expense section. It becomes True after the first completed read
        ' of TaxReturn_NonUSSelfEmploymentExpense.
        Return _taxReturn_NonUSSelfEmploymentExpense_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSSelfEmploymentExpense As Silos.TaxReturn_NonUSSelfEmploymentExpense.API
      Get
        If _taxReturn_NonUSSelfEmploymentExpense Is Nothing Then _taxReturn_NonUSSelfEmploymentExpense = New Silos.TaxReturn_NonUSSelfEmploymentExpense.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSSelfEmploymentExpense_IsInstantiated = True
        ' The field cannot be Nothing when this line runs, because the lines above either assigned
        ' it or found it already set.
        Return _taxReturn_NonUSSelfEmploymentExpense
      End Get
    End Property

    ' Private _taxReturn_NonUSSelfEmploymentVehicle As Silos.TaxReturn_NonUSSelfEmploymentVehicle.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSSelfEmploymentVehicle_IsInstantiated As Boolean
      Get
        ' This is a pure getter over the vehicle section's flag and never causes construction.
        Return _taxReturn_NonUSSelfEmploymentVehicle_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSSelfEmploymentVehicle As Silos.TaxReturn_NonUSSelfEmploymentVehicle.API
      Get
        ' The credentials are handed over once, when the vehicle API is first built. Later reads
        ' reuse that object.
        If _taxReturn_NonUSSelfEmploymentVehicle Is Nothing Then _taxReturn_NonUSSelfEmploymentVehicle = New Silos.TaxReturn_NonUSSelfEmploymentVehicle.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSSelfEmploymentVehicle_IsInstantiated = True
        Return _taxReturn_NonUSSelfEmploymentVehicle
      End Get
    End Property

    ' Private _taxReturn_NonUSTaxPaid As Silos.TaxReturn_NonUSTaxPaid.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSTaxPaid_IsInstantiated As Boolean
      Get
        ' Once True, this stays True for the life of the service as far as these getters go,
        ' because no member here resets it.
        Return _taxReturn_NonUSTaxPaid_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSTaxPaid As Silos.TaxReturn_NonUSTaxPaid.API
      Get
        ' The first read pays the construction cost. Every later read costs only the Nothing
        ' check, a flag assignment and a return.
        If _taxReturn_NonUSTaxPaid Is Nothing Then _taxReturn_NonUSTaxPaid = New Silos.TaxReturn_NonUSTaxPaid.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSTaxPaid_IsInstantiated = True
        Return _taxReturn_NonUSTaxPaid
      End Get
    End Property

    ' Private _taxReturn_NonUSTrust As Silos.TaxReturn_NonUSTrust.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSTrust_IsInstantiated As Boolean
      Get
        ' Reading this flag after a failed first read of TaxReturn_NonUSTrust still gives False,
        ' because the flag assignment is never reached when the constructor throws.
        Return _taxReturn_NonUSTrust_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSTrust As Silos.TaxReturn_NonUSTrust.API
      Get
        ' This uses the same Is Nothing reference test as every other section. An existing trust
        ' object is kept regardless of its contents.
        If _taxReturn_NonUSTrust Is Nothing Then _taxReturn_NonUSTrust = New Silos.TaxReturn_NonUSTrust.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSTrust_IsInstantiated = True
        Return _taxReturn_NonUSTrust
      End Get
    End Property

    ' Private _taxReturn_NonUSUnemploymentBenefit As Silos.TaxReturn_NonUSUnemploymentBenefit.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_NonUSUnemploymentBenefit_IsInstantiated As Boolean
      Get
        ' This stays False on services that never read TaxReturn_NonUSUnemploymentBenefit.
        Return _taxReturn_NonUSUnemploymentBenefit_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_NonUSUnemploymentBenefit As Silos.TaxReturn_NonUSUnemploymentBenefit.API
      Get
        ' The object is built lazily, so a service used only for other sections never creates this
        ' one.
        If _taxReturn_NonUSUnemploymentBenefit Is Nothing Then _taxReturn_NonUSUnemploymentBenefit = New Silos.TaxReturn_NonUSUnemploymentBenefit.API(DBConnection.AppDbCredentials)
        _taxReturn_NonUSUnemploymentBenefit_IsInstantiated = True
        Return _taxReturn_NonUSUnemploymentBenefit
      End Get
    End Property

    ' Private _taxReturn_OtherInfo As Silos.TaxReturn_OtherInfo.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_OtherInfo_IsInstantiated As Boolean
      Get
        ' This is a plain Boolean read with no side effect on the OtherInfo section.
        Return _taxReturn_OtherInfo_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_OtherInfo As Silos.TaxReturn_OtherInfo.API
      Get
        ' This section is created in the same way as the rest: construct on first read, then
        ' return the stored instance on every later read of this service.
        If _taxReturn_OtherInfo Is Nothing Then _taxReturn_OtherInfo = New Silos.TaxReturn_OtherInfo.API(DBConnection.AppDbCredentials)
        _taxReturn_OtherInfo_IsInstantiated = True
        Return _taxReturn_OtherInfo
      End Get
    End Property

    ' Private _taxReturn_PFIC As Silos.TaxReturn_PFIC.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_PFIC_IsInstantiated As Boolean
      Get
        ' The PFIC flag is independent of the PFICSale flag below. Opening one section leaves the
        ' other's flag unchanged.
        Return _taxReturn_PFIC_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_PFIC As Silos.TaxReturn_PFIC.API
      Get
        ' Reading TaxReturn_PFIC creates only this object. TaxReturn_PFICSale keeps its own field
        ' and is built only when that property is read.
        If _taxReturn_PFIC Is Nothing Then _taxReturn_PFIC = New Silos.TaxReturn_PFIC.API(DBConnection.AppDbCredentials)
        _taxReturn_PFIC_IsInstantiated = True
        Return _taxReturn_PFIC
      End Get
    End Property

    ' Private _taxReturn_PFICSale As Silos.TaxReturn_PFICSale.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_PFICSale_IsInstantiated As Boolean
      Get
        ' This becomes True only through TaxReturn_PFICSale, never as a result of reading
        ' TaxReturn_PFIC.
        Return _taxReturn_PFICSale_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_PFICSale As Silos.TaxReturn_PFICSale.API
      Get
        ' If the PFICSale constructor throws, the PFIC object, if already built, is unaffected,
        ' because the two fields are separate.
        If _taxReturn_PFICSale Is Nothing Then _taxReturn_PFICSale = New Silos.TaxReturn_PFICSale.API(DBConnection.AppDbCredentials)
        _taxReturn_PFICSale_IsInstantiated = True
        Return _taxReturn_PFICSale
      End Get
    End Property

    ' Private _taxReturn_ProformaPendingList As Silos.TaxReturn_ProformaPendingList.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_ProformaPendingList_IsInstantiated As Boolean
      Get
        ' This reports whether the pending-list section was opened on this service, without
        ' opening it.
        Return _taxReturn_ProformaPendingList_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_ProformaPendingList As Silos.TaxReturn_ProformaPendingList.API
      Get
        ' The first read builds the API with the current credentials. Every later read returns
        ' that instance unchanged.
        If _taxReturn_ProformaPendingList Is Nothing Then _taxReturn_ProformaPendingList = New Silos.TaxReturn_ProformaPendingList.API(DBConnection.AppDbCredentials)
        _taxReturn_ProformaPendingList_IsInstantiated = True
        Return _taxReturn_ProformaPendingList
      End Get
    End Property

    ' Private _taxReturn_PropertyExpense As Silos.TaxReturn_PropertyExpense.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_PropertyExpense_IsInstantiated As Boolean
      Get
        ' Each of the three property sections (expense, improvement, income) has its own flag.
        ' This one covers only the expense section.
        Return _taxReturn_PropertyExpense_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_PropertyExpense As Silos.TaxReturn_PropertyExpense.API
      Get
        ' The expense object is created only here. Reading the improvement or income properties
        ' never assigns this field.
        If _taxReturn_PropertyExpense Is Nothing Then _taxReturn_PropertyExpense = New Silos.TaxReturn_PropertyExpense.API(DBConnection.AppDbCredentials)
        _taxReturn_PropertyExpense_IsInstantiated = True
        Return _taxReturn_PropertyExpense
      End Get
    End Property

    ' Private _taxReturn_PropertyImprovement As Silos.TaxReturn_PropertyImprovement.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_PropertyImprovement_IsInstantiated As Boolean
      Get
        ' This is False until TaxReturn_PropertyImprovement completes a read, and it does not
        ' follow the other property sections.
        Return _taxReturn_PropertyImprovement_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_PropertyImprovement As Silos.TaxReturn_PropertyImprovement.API
      Get
        ' A failed construction leaves the field Nothing and skips the flag. The next read runs
        ' this line again.
        If _taxReturn_PropertyImprovement Is Nothing Then _taxReturn_PropertyImprovement = New Silos.TaxReturn_PropertyImprovement.API(DBConnection.AppDbCredentials)
        _taxReturn_PropertyImprovement_IsInstantiated = True
        Return _taxReturn_PropertyImprovement
      End Get
    End Property

    ' Private _taxReturn_PropertyIncome As Silos.TaxReturn_PropertyIncome.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_PropertyIncome_IsInstantiated As Boolean
      Get
        ' A side-effect-free check. It never triggers creation of the income object.
        Return _taxReturn_PropertyIncome_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_PropertyIncome As Silos.TaxReturn_PropertyIncome.API
      Get
        ' Worked example: reading TaxReturn_PropertyIncome twice builds one object and returns it
        ' twice, while the expense and improvement fields stay as they were.
        If _taxReturn_PropertyIncome Is Nothing Then _taxReturn_PropertyIncome = New Silos.TaxReturn_PropertyIncome.API(DBConnection.AppDbCredentials)
        _taxReturn_PropertyIncome_IsInstantiated = True
        Return _taxReturn_PropertyIncome
      End Get
    End Property

    ' Private _taxReturn_QualifiedHealthPlan As Silos.TaxReturn_QualifiedHealthPlan.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_QualifiedHealthPlan_IsInstantiated As Boolean
      Get
        ' This stays False on a service that has not read TaxReturn_QualifiedHealthPlan.
        Return _taxReturn_QualifiedHealthPlan_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_QualifiedHealthPlan As Silos.TaxReturn_QualifiedHealthPlan.API
      Get
        ' The credentials are used only for this first construction. Later reads go straight to
        ' the flag and the return.
        If _taxReturn_QualifiedHealthPlan Is Nothing Then _taxReturn_QualifiedHealthPlan = New Silos.TaxReturn_QualifiedHealthPlan.API(DBConnection.AppDbCredentials)
        _taxReturn_QualifiedHealthPlan_IsInstantiated = True
        Return _taxReturn_QualifiedHealthPlan
      End Get
    End Property

    ' Private _taxReturn_QuestionScreen As Silos.TaxReturn_QuestionScreen.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_QuestionScreen_IsInstantiated As Boolean
      Get
        ' This is tracked separately from the QuestionScreenCount section's flag, despite the
        ' shared name prefix.
        Return _taxReturn_QuestionScreen_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_QuestionScreen As Silos.TaxReturn_QuestionScreen.API
      Get
        ' Building the QuestionScreen object does not build the QuestionScreenCount or QuestionSet
        ' objects. Each is created by its own getter.
        If _taxReturn_QuestionScreen Is Nothing Then _taxReturn_QuestionScreen = New Silos.TaxReturn_QuestionScreen.API(DBConnection.AppDbCredentials)
        _taxReturn_QuestionScreen_IsInstantiated = True
        Return _taxReturn_QuestionScreen
      End Get
    End Property

    ' Private _taxReturn_QuestionScreenCount As Silos.TaxReturn_QuestionScreenCount.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_QuestionScreenCount_IsInstantiated As Boolean
      Get
        ' True only after TaxReturn_QuestionScreenCount has been read to completion on this
        ' service.
        Return _taxReturn_QuestionScreenCount_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_QuestionScreenCount As Silos.TaxReturn_QuestionScreenCount.API
      Get
        ' After a normal return this field is set, so every later read skips construction and
        ' reuses the same count object.
        If _taxReturn_QuestionScreenCount Is Nothing Then _taxReturn_QuestionScreenCount = New Silos.TaxReturn_QuestionScreenCount.API(DBConnection.AppDbCredentials)
        _taxReturn_QuestionScreenCount_IsInstantiated = True
        Return _taxReturn_QuestionScreenCount
      End Get
    End Property

    ' Private _taxReturn_QuestionSet As Silos.TaxReturn_QuestionSet.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_QuestionSet_IsInstantiated As Boolean
      Get
        ' This plain read never opens the QuestionSet section.
        Return _taxReturn_QuestionSet_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_QuestionSet As Silos.TaxReturn_QuestionSet.API
      Get
        ' The QuestionSet object is shared by all callers of this property on the same service
        ' instance.
        If _taxReturn_QuestionSet Is Nothing Then _taxReturn_QuestionSet = New Silos.TaxReturn_QuestionSet.API(DBConnection.AppDbCredentials)
        _taxReturn_QuestionSet_IsInstantiated = True
        Return _taxReturn_QuestionSet
      End Get
    End Property

    ' Private _taxReturn_ReadyToSendToCCH As Silos.TaxReturn_ReadyToSendToCCH.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_ReadyToSendToCCH_IsInstantiated As Boolean
      Get
        ' The flag for this section is independent of the ResetCCHExport flag below.
        Return _taxReturn_ReadyToSendToCCH_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_ReadyToSendToCCH As Silos.TaxReturn_ReadyToSendToCCH.API
      Get
        ' Reading TaxReturn_ReadyToSendToCCH creates only this object. The ResetCCHExport object
        ' is created by its own property.
        If _taxReturn_ReadyToSendToCCH Is Nothing Then _taxReturn_ReadyToSendToCCH = New Silos.TaxReturn_ReadyToSendToCCH.API(DBConnection.AppDbCredentials)
        _taxReturn_ReadyToSendToCCH_IsInstantiated = True
        Return _taxReturn_ReadyToSendToCCH
      End Get
    End Property

    ' Private _taxReturn_ResetCCHExport As Silos.TaxReturn_ResetCCHExport.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_ResetCCHExport_IsInstantiated As Boolean
      Get
        ' This becomes True only through TaxReturn_ResetCCHExport. Reading
        ' TaxReturn_ReadyToSendToCCH has no effect on it.
        Return _taxReturn_ResetCCHExport_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_ResetCCHExport As Silos.TaxReturn_ResetCCHExport.API
      Get
        ' This follows the same once-per-service construction. A constructor exception leaves the
        ' field Nothing so the next read retries.
        If _taxReturn_ResetCCHExport Is Nothing Then _taxReturn_ResetCCHExport = New Silos.TaxReturn_ResetCCHExport.API(DBConnection.AppDbCredentials)
        _taxReturn_ResetCCHExport_IsInstantiated = True
        Return _taxReturn_ResetCCHExport
      End Get
    End Property

    ' Private _taxReturn_ResidentialAddress As Silos.TaxReturn_ResidentialAddress.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_ResidentialAddress_IsInstantiated As Boolean
      Get
        ' This reports only whether the residential-address object has been created, and creates
        ' nothing itself.
        Return _taxReturn_ResidentialAddress_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_ResidentialAddress As Silos.TaxReturn_ResidentialAddress.API
      Get
        ' The credentials are taken once, at first construction, and are not re-read while the
        ' field stays set.
        If _taxReturn_ResidentialAddress Is Nothing Then _taxReturn_ResidentialAddress = New Silos.TaxReturn_ResidentialAddress.API(DBConnection.AppDbCredentials)
        _taxReturn_ResidentialAddress_IsInstantiated = True
        Return _taxReturn_ResidentialAddress
      End Get
    End Property

    ' Private _taxReturn_Search As Silos.TaxReturn_Search.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_Search_IsInstantiated As Boolean
      Get
        ' This is False until TaxReturn_Search completes its first read on this service.
        Return _taxReturn_Search_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_Search As Silos.TaxReturn_Search.API
      Get
        ' The search object is cached in the same way as the others, so repeated searches through
        ' this property reuse one API instance.
        If _taxReturn_Search Is Nothing Then _taxReturn_Search = New Silos.TaxReturn_Search.API(DBConnection.AppDbCredentials)
        _taxReturn_Search_IsInstantiated = True
        Return _taxReturn_Search
      End Get
    End Property

    ' Private _taxReturn_Simple As Silos.TaxReturn_Simple.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_Simple_IsInstantiated As Boolean
      Get
        ' This is a plain Boolean read that leaves _taxReturn_Simple as it is.
        Return _taxReturn_Simple_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_Simple As Silos.TaxReturn_Simple.API
      Get
        ' Only the assignment depends on the Nothing check. The flag and the Return below run on
        ' every read.
        If _taxReturn_Simple Is Nothing Then _taxReturn_Simple = New Silos.TaxReturn_Simple.API(DBConnection.AppDbCredentials)
        _taxReturn_Simple_IsInstantiated = True
        Return _taxReturn_Simple
      End Get
    End Property

    ' Private _taxReturn_SIPP As Silos.TaxReturn_SIPP.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_SIPP_IsInstantiated As Boolean
      Get
        ' This stays False on any service that has not read TaxReturn_SIPP.
        Return _taxReturn_SIPP_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_SIPP As Silos.TaxReturn_SIPP.API
      Get
        ' Built once per service on first read and returned unchanged afterwards.
        If _taxReturn_SIPP Is Nothing Then _taxReturn_SIPP = New Silos.TaxReturn_SIPP.API(DBConnection.AppDbCredentials)
        _taxReturn_SIPP_IsInstantiated = True
        Return _taxReturn_SIPP
      End Get
    End Property

    ' Private _taxReturn_Start As Silos.TaxReturn_Start.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_Start_IsInstantiated As Boolean
      Get
        ' Reading this flag does not start anything. It only reports whether TaxReturn_Start has
        ' been read.
        Return _taxReturn_Start_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_Start As Silos.TaxReturn_Start.API
      Get
        ' Despite its name, this section has no ordering role in the code here. It is created
        ' lazily like the others, and other sections can be read before it.
        If _taxReturn_Start Is Nothing Then _taxReturn_Start = New Silos.TaxReturn_Start.API(DBConnection.AppDbCredentials)
        _taxReturn_Start_IsInstantiated = True
        Return _taxReturn_Start
      End Get
    End Property

    ' Private _taxReturn_StateFiling As Silos.TaxReturn_StateFiling.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_StateFiling_IsInstantiated As Boolean
      Get
        ' This is independent of the StateFilingIdentity flag below.
        Return _taxReturn_StateFiling_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_StateFiling As Silos.TaxReturn_StateFiling.API
      Get
        ' Reading TaxReturn_StateFiling builds only this object and leaves the StateFilingIdentity
        ' field untouched.
        If _taxReturn_StateFiling Is Nothing Then _taxReturn_StateFiling = New Silos.TaxReturn_StateFiling.API(DBConnection.AppDbCredentials)
        _taxReturn_StateFiling_IsInstantiated = True
        Return _taxReturn_StateFiling
      End Get
    End Property

    ' Private _taxReturn_StateFilingIdentity As Silos.TaxReturn_StateFilingIdentity.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_StateFilingIdentity_IsInstantiated As Boolean
      Get
        ' This becomes True only through TaxReturn_StateFilingIdentity, whatever the state of
        ' TaxReturn_StateFiling.
        Return _taxReturn_StateFilingIdentity_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_StateFilingIdentity As Silos.TaxReturn_StateFilingIdentity.API
      Get
        ' This uses the same lazy construction. A throwing constructor leaves the field Nothing
        ' and the flag False.
        If _taxReturn_StateFilingIdentity Is Nothing Then _taxReturn_StateFilingIdentity = New Silos.TaxReturn_StateFilingIdentity.API(DBConnection.AppDbCredentials)
        _taxReturn_StateFilingIdentity_IsInstantiated = True
        Return _taxReturn_StateFilingIdentity
      End Get
    End Property

    ' Private _taxReturn_SubTitleList As Silos.TaxReturn_SubTitleList.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_SubTitleList_IsInstantiated As Boolean
      Get
        ' A side-effect-free read of the subtitle-list section's flag.
        Return _taxReturn_SubTitleList_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_SubTitleList As Silos.TaxReturn_SubTitleList.API
      Get
        ' The first read builds the object and later reads return the same instance, so any state
        ' it holds persists across calls on this service.
        If _taxReturn_SubTitleList Is Nothing Then _taxReturn_SubTitleList = New Silos.TaxReturn_SubTitleList.API(DBConnection.AppDbCredentials)
        _taxReturn_SubTitleList_IsInstantiated = True
        Return _taxReturn_SubTitleList
      End Get
    End Property

    ' Private _taxReturn_TermsConsent As Silos.TaxReturn_TermsConsent.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_TermsConsent_IsInstantiated As Boolean
      Get
        ' This stays False until TaxReturn_TermsConsent has been read to completion.
        Return _taxReturn_TermsConsent_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_TermsConsent As Silos.TaxReturn_TermsConsent.API
      Get
        ' The credentials are passed here only once. Later reads reuse the constructed object.
        If _taxReturn_TermsConsent Is Nothing Then _taxReturn_TermsConsent = New Silos.TaxReturn_TermsConsent.API(DBConnection.AppDbCredentials)
        _taxReturn_TermsConsent_IsInstantiated = True
        Return _taxReturn_TermsConsent
      End Get
    End Property

    ' Private _taxReturn_UpdateName As Silos.TaxReturn_UpdateName.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_UpdateName_IsInstantiated As Boolean
      Get
        ' This reports whether the UpdateName section was opened, without opening it.
        Return _taxReturn_UpdateName_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_UpdateName As Silos.TaxReturn_UpdateName.API
      Get
        ' This is created lazily, so a service that never reads this property never builds the
        ' object.
        If _taxReturn_UpdateName Is Nothing Then _taxReturn_UpdateName = New Silos.TaxReturn_UpdateName.API(DBConnection.AppDbCredentials)
        _taxReturn_UpdateName_IsInstantiated = True
        Return _taxReturn_UpdateName
      End Get
    End Property

    ' Private _taxReturn_USCapitalGainNonProperty As Silos.TaxReturn_USCapitalGainNonProperty.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_USCapitalGainNonProperty_IsInstantiated As Boolean
      Get
        ' The US capital-gain flag is separate from the non-US one earlier in this region. Each
        ' one changes only through its own getter.
        Return _taxReturn_USCapitalGainNonProperty_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_USCapitalGainNonProperty As Silos.TaxReturn_USCapitalGainNonProperty.API
      Get
        ' Reading this property does not create TaxReturn_NonUSCapitalGainNonProperty. The US and
        ' non-US sections are independent.
        If _taxReturn_USCapitalGainNonProperty Is Nothing Then _taxReturn_USCapitalGainNonProperty = New Silos.TaxReturn_USCapitalGainNonProperty.API(DBConnection.AppDbCredentials)
        _taxReturn_USCapitalGainNonProperty_IsInstantiated = True
        Return _taxReturn_USCapitalGainNonProperty
      End Get
    End Property

    ' Private _taxReturn_USCharityContribution As Silos.TaxReturn_USCharityContribution.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_USCharityContribution_IsInstantiated As Boolean
      Get
        ' False until TaxReturn_USCharityContribution completes a read on this service.
        Return _taxReturn_USCharityContribution_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_USCharityContribution As Silos.TaxReturn_USCharityContribution.API
      Get
        ' This is built on first read with the current credentials. Later reads return that same
        ' object.
        If _taxReturn_USCharityContribution Is Nothing Then _taxReturn_USCharityContribution = New Silos.TaxReturn_USCharityContribution.API(DBConnection.AppDbCredentials)
        _taxReturn_USCharityContribution_IsInstantiated = True
        Return _taxReturn_USCharityContribution
      End Get
    End Property

    ' Private _taxReturn_USDividend As Silos.TaxReturn_USDividend.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_USDividend_IsInstantiated As Boolean
      Get
        ' Tracked apart from the NonUSDividend flag, so the two dividend sections can be opened in
        ' either order or not at all.
        Return _taxReturn_USDividend_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_USDividend As Silos.TaxReturn_USDividend.API
      Get
        ' Worked example: reading TaxReturn_NonUSDividend and then TaxReturn_USDividend builds two
        ' distinct objects, one per field.
        If _taxReturn_USDividend Is Nothing Then _taxReturn_USDividend = New Silos.TaxReturn_USDividend.API(DBConnection.AppDbCredentials)
        _taxReturn_USDividend_IsInstantiated = True
        Return _taxReturn_USDividend
      End Get
    End Property

    ' Private _taxReturn_USEmploymentIncome As Silos.TaxReturn_USEmploymentIncome.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_USEmploymentIncome_IsInstantiated As Boolean
      Get
        ' A plain read that leaves the US employment-income field untouched.
        Return _taxReturn_USEmploymentIncome_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_USEmploymentIncome As Silos.TaxReturn_USEmploymentIncome.API
      Get
        ' Created once per service. A constructor exception skips the flag assignment and leaves
        ' the field for a retry.
        If _taxReturn_USEmploymentIncome Is Nothing Then _taxReturn_USEmploymentIncome = New Silos.TaxReturn_USEmploymentIncome.API(DBConnection.AppDbCredentials)
        _taxReturn_USEmploymentIncome_IsInstantiated = True
        Return _taxReturn_USEmploymentIncome
      End Get
    End Property

    ' Private _taxReturn_USEmploymentStockOption As Silos.TaxReturn_USEmploymentStockOption.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_USEmploymentStockOption_IsInstantiated As Boolean
      Get
        ' This becomes True only through TaxReturn_USEmploymentStockOption, regardless of the
        ' non-US stock-option section.
        Return _taxReturn_USEmploymentStockOption_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_USEmploymentStockOption As Silos.TaxReturn_USEmploymentStockOption.API
      Get
        ' The object is cached in its own field, so repeated reads of this property share one
        ' instance.
        If _taxReturn_USEmploymentStockOption Is Nothing Then _taxReturn_USEmploymentStockOption = New Silos.TaxReturn_USEmploymentStockOption.API(DBConnection.AppDbCredentials)
        _taxReturn_USEmploymentStockOption_IsInstantiated = True
        Return _taxReturn_USEmploymentStockOption
      End Get
    End Property

    ' Private _taxReturn_USGovtPayment As Silos.TaxReturn_USGovtPayment.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_USGovtPayment_IsInstantiated As Boolean
      Get
        ' This stays False until TaxReturn_USGovtPayment has been read on this service.
        Return _taxReturn_USGovtPayment_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_USGovtPayment As Silos.TaxReturn_USGovtPayment.API
      Get
        ' The credentials are used only when this field is Nothing. Steady-state reads never touch
        ' DBConnection.
        If _taxReturn_USGovtPayment Is Nothing Then _taxReturn_USGovtPayment = New Silos.TaxReturn_USGovtPayment.API(DBConnection.AppDbCredentials)
        _taxReturn_USGovtPayment_IsInstantiated = True
        Return _taxReturn_USGovtPayment
      End Get
    End Property

    ' Private _taxReturn_USInterest As Silos.TaxReturn_USInterest.API ' repeat: declared in AppDBService.vb
    Public ReadOnly Property TaxReturn_USInterest_IsInstantiated As Boolean
      Get
        ' This is the last flag in the region. Like all the others, it is only ever set to True by
        ' its own getter.
        Return _taxReturn_USInterest_IsInstantiated
      End Get
    End Property

    Public ReadOnly Property TaxReturn_USInterest As Silos.TaxReturn_USInterest.API
      Get
        ' As in every section above, the first read constructs and later reads reuse. After a
        ' normal return the result is never Nothing.
        If _taxReturn_USInterest Is Nothing Then _taxReturn_USInterest = New Silos.TaxReturn_USInterest.API(DBConnection.AppDbCredentials)
        _taxReturn_USInterest_IsInstantiated = True
        Return _taxReturn_USInterest
      End Get
    End Property

#End Region

  End Class
End Namespace
