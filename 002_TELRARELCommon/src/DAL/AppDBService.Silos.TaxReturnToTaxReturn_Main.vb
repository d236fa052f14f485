' Gives the data-access service one lazily built API object per tax-return silo, each created on
' first read from DBConnection.AppDbCredentials and then cached in its own backing field for the
' life of this AppDBService instance. Every silo follows the same pair: a getter that builds the
' API if its field is Nothing, sets a companion flag to True and returns the cached instance, and
' an _IsInstantiated reader that reports that flag without building anything. The flag lets
' callers ask whether a silo has been touched without causing its API to be constructed as a side
' effect. No silo getter depends on another, so they may be read in any order.
Imports Microsoft.Identity.Client
Imports System.Data.Common
Imports System.Security.Cryptography
Namespace DAL
Partial Public Class AppDBService

  '
  ' TaxReturn
  '
  ' Private _taxReturn As TELRAREL.Common.DAL.Silos.TaxReturn.API ' repeat: declared in AppDBService.vb
  ''' <summary>
  ''' Reading this never creates the TaxReturn API. It only reports whether the TaxReturn property
  ''' has returned at least once.
  ''' </summary>
  ReadOnly Property TaxReturn_IsInstantiated As Boolean
    Get
      Return _taxReturn_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Lazy getter: the API is built only when the field is Nothing, so repeated reads return one
  ''' shared instance per AppDBService. Example: the first read builds instance A and sets the flag;
  ''' the second and later reads skip construction and return A again.
  ''' </summary>
  ReadOnly Property TaxReturn As TELRAREL.Common.DAL.Silos.TaxReturn.API
    Get
      ' The single-line If guards only the assignment; the flag write and Return below run on
      ' every read. AppDbCredentials is consulted only here, while the field is still Nothing, so
      ' a cached API is never rebuilt with newer credentials.
      If _taxReturn Is Nothing Then _taxReturn = New TELRAREL.Common.DAL.Silos.TaxReturn.API(DBConnection.AppDbCredentials)
      ' Set after the field is assigned, so if the constructor throws, this line is never reached,
      ' the field stays Nothing and the next read tries construction again.
      _taxReturn_IsInstantiated = True
      ' New never yields Nothing, so this getter either returns an instance or throws; callers
      ' need no null check on the result.
      Return _taxReturn
    End Get
  End Property

  '
  ' TaxReturn_AdvanceChildTaxCredit
  '
  ' Private _taxReturn_AdvanceChildTaxCredit As TELRAREL.Common.DAL.Silos.TaxReturn_AdvanceChildTaxCredit.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_AdvanceChildTaxCredit_IsInstantiated As Boolean
    Get
      ' Reads only the flag, so checking it does not construct the TaxReturn_AdvanceChildTaxCredit
      ' API.
      Return _taxReturn_AdvanceChildTaxCredit_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Same lazy pattern as TaxReturn: one instance per service object, built from
  ''' DBConnection.AppDbCredentials the first time this getter runs.
  ''' </summary>
  ReadOnly Property TaxReturn_AdvanceChildTaxCredit As TELRAREL.Common.DAL.Silos.TaxReturn_AdvanceChildTaxCredit.API
    Get
      If _taxReturn_AdvanceChildTaxCredit Is Nothing Then _taxReturn_AdvanceChildTaxCredit = New TELRAREL.Common.DAL.Silos.TaxReturn_AdvanceChildTaxCredit.API(DBConnection.AppDbCredentials)
      ' Rewritten to True on each read; after the first successful read the write changes nothing,
      ' so the flag records use, not a count of reads.
      _taxReturn_AdvanceChildTaxCredit_IsInstantiated = True
      Return _taxReturn_AdvanceChildTaxCredit
    End Get
  End Property

  '
  ' TaxReturn_AlimonyPaid
  '
  ' Private _taxReturn_AlimonyPaid As TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_AlimonyPaid_IsInstantiated As Boolean
    Get
      ' Reports whether the AlimonyPaid getter has got past its construction step at least once;
      ' it has no effect on the field.
      Return _taxReturn_AlimonyPaid_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_AlimonyPaid As TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid.API
    Get
      ' Example: a read made only to check whether the API exists would still build it here; use
      ' the flag reader above for that.
      If _taxReturn_AlimonyPaid Is Nothing Then _taxReturn_AlimonyPaid = New TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid.API(DBConnection.AppDbCredentials)
      _taxReturn_AlimonyPaid_IsInstantiated = True
      ' Returns the same cached object that every later read of TaxReturn_AlimonyPaid will return.
      Return _taxReturn_AlimonyPaid
    End Get
  End Property

  '
  ' TaxReturn_AlimonyReceived
  '
  ' Private _taxReturn_AlimonyReceived As TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyReceived.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_AlimonyReceived_IsInstantiated As Boolean
    Get
      Return _taxReturn_AlimonyReceived_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Kept separate from TaxReturn_AlimonyPaid: each silo has its own field, flag and instance, even
  ''' though both are built from the same credentials value.
  ''' </summary>
  ReadOnly Property TaxReturn_AlimonyReceived As TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyReceived.API
    Get
      If _taxReturn_AlimonyReceived Is Nothing Then _taxReturn_AlimonyReceived = New TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyReceived.API(DBConnection.AppDbCredentials)
      ' Order matters: writing the flag after the assignment keeps the rule that a True flag
      ' follows a successful construction.
      _taxReturn_AlimonyReceived_IsInstantiated = True
      Return _taxReturn_AlimonyReceived
    End Get
  End Property

  '
  ' TaxReturn_BankAccount
  '
  ' Private _taxReturn_BankAccount As TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_BankAccount_IsInstantiated As Boolean
    Get
      ' False here means no read of TaxReturn_BankAccount has yet got past construction; a True
      ' value does not say the API has been used for any query.
      Return _taxReturn_BankAccount_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_BankAccount As TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.API
    Get
      ' Only a Nothing field triggers construction; once set, this property has no path that
      ' replaces or clears the instance.
      If _taxReturn_BankAccount Is Nothing Then _taxReturn_BankAccount = New TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount.API(DBConnection.AppDbCredentials)
      _taxReturn_BankAccount_IsInstantiated = True
      Return _taxReturn_BankAccount
    End Get
  End Property

  '
  ' TaxReturn_BFR
  '
  ' Private _taxReturn_BFR As TELRAREL.Common.DAL.Silos.TaxReturn_BFR.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_BFR_IsInstantiated As Boolean
    Get
      Return _taxReturn_BFR_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Lazy getter for the BFR silo API; the first read pays the construction cost and later reads
  ''' only check the field and return it.
  ''' </summary>
  ReadOnly Property TaxReturn_BFR As TELRAREL.Common.DAL.Silos.TaxReturn_BFR.API
    Get
      If _taxReturn_BFR Is Nothing Then _taxReturn_BFR = New TELRAREL.Common.DAL.Silos.TaxReturn_BFR.API(DBConnection.AppDbCredentials)
      ' Example: reads 1, 2 and 3 all set the flag to True; only read 1 changed it, and only read
      ' 1 created an object.
      _taxReturn_BFR_IsInstantiated = True
      Return _taxReturn_BFR
    End Get
  End Property

  '
  ' TaxReturn_CalcTotals
  '
  ' Private _taxReturn_CalcTotals As TELRAREL.Common.DAL.Silos.TaxReturn_CalcTotals.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_CalcTotals_IsInstantiated As Boolean
    Get
      ' Lets a caller find out whether the CalcTotals API exists without forcing it into
      ' existence.
      Return _taxReturn_CalcTotals_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_CalcTotals As TELRAREL.Common.DAL.Silos.TaxReturn_CalcTotals.API
    Get
      ' DBConnection.AppDbCredentials is evaluated only on this path, so if reading it throws on
      ' first use the exception surfaces here and nothing is cached.
      If _taxReturn_CalcTotals Is Nothing Then _taxReturn_CalcTotals = New TELRAREL.Common.DAL.Silos.TaxReturn_CalcTotals.API(DBConnection.AppDbCredentials)
      _taxReturn_CalcTotals_IsInstantiated = True
      Return _taxReturn_CalcTotals
    End Get
  End Property

  '
  ' TaxReturn_Cancel
  '
  ' Private _taxReturn_Cancel As TELRAREL.Common.DAL.Silos.TaxReturn_Cancel.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Cancel_IsInstantiated As Boolean
    Get
      Return _taxReturn_Cancel_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Reading this property is enough to create the Cancel API; there is no separate initialise call
  ''' to make first.
  ''' </summary>
  ReadOnly Property TaxReturn_Cancel As TELRAREL.Common.DAL.Silos.TaxReturn_Cancel.API
    Get
      If _taxReturn_Cancel Is Nothing Then _taxReturn_Cancel = New TELRAREL.Common.DAL.Silos.TaxReturn_Cancel.API(DBConnection.AppDbCredentials)
      _taxReturn_Cancel_IsInstantiated = True
      ' Same instance on every read, so any state the API holds carries over between calls made
      ' through this service object.
      Return _taxReturn_Cancel
    End Get
  End Property

  '
  ' TaxReturn_CapitalGainProperty
  '
  ' Private _taxReturn_CapitalGainProperty As TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainProperty.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_CapitalGainProperty_IsInstantiated As Boolean
    Get
      ' Only the flag is read; the CapitalGainProperty field stays as it was.
      Return _taxReturn_CapitalGainProperty_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_CapitalGainProperty As TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainProperty.API
    Get
      ' Constructed with the same credentials value as every other silo getter in this class; none
      ' of them pass per-silo settings.
      If _taxReturn_CapitalGainProperty Is Nothing Then _taxReturn_CapitalGainProperty = New TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainProperty.API(DBConnection.AppDbCredentials)
      _taxReturn_CapitalGainProperty_IsInstantiated = True
      Return _taxReturn_CapitalGainProperty
    End Get
  End Property

  '
  ' TaxReturn_CapitalGainPropertyImprovement
  '
  ' Private _taxReturn_CapitalGainPropertyImprovement As TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainPropertyImprovement.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_CapitalGainPropertyImprovement_IsInstantiated As Boolean
    Get
      Return _taxReturn_CapitalGainPropertyImprovement_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Independent of TaxReturn_CapitalGainProperty: reading one neither builds nor flags the other.
  ''' </summary>
  ReadOnly Property TaxReturn_CapitalGainPropertyImprovement As TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainPropertyImprovement.API
    Get
      If _taxReturn_CapitalGainPropertyImprovement Is Nothing Then _taxReturn_CapitalGainPropertyImprovement = New TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainPropertyImprovement.API(DBConnection.AppDbCredentials)
      ' The flag write follows the guarded assignment, so it is reached only when the field now
      ' holds an instance.
      _taxReturn_CapitalGainPropertyImprovement_IsInstantiated = True
      Return _taxReturn_CapitalGainPropertyImprovement
    End Get
  End Property

  '
  ' TaxReturn_CapitalGainPropertyRentalPeriod
  '
  ' Private _taxReturn_CapitalGainPropertyRentalPeriod As TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainPropertyRentalPeriod.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_CapitalGainPropertyRentalPeriod_IsInstantiated As Boolean
    Get
      ' Side-effect-free companion to TaxReturn_CapitalGainPropertyRentalPeriod.
      Return _taxReturn_CapitalGainPropertyRentalPeriod_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_CapitalGainPropertyRentalPeriod As TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainPropertyRentalPeriod.API
    Get
      ' When the field is already set, this line does nothing and the credentials are not read.
      If _taxReturn_CapitalGainPropertyRentalPeriod Is Nothing Then _taxReturn_CapitalGainPropertyRentalPeriod = New TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainPropertyRentalPeriod.API(DBConnection.AppDbCredentials)
      _taxReturn_CapitalGainPropertyRentalPeriod_IsInstantiated = True
      ' Returns the cached field rather than a fresh object, so two reads give the same reference.
      Return _taxReturn_CapitalGainPropertyRentalPeriod
    End Get
  End Property

  '
  ' TaxReturn_Client
  '
  ' Private _taxReturn_Client As TELRAREL.Common.DAL.Silos.TaxReturn_Client.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Client_IsInstantiated As Boolean
    Get
      ' Tells whether TaxReturn_Client has been read successfully; it never triggers construction.
      Return _taxReturn_Client_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Example trace: field Nothing, flag not yet set, so build instance C, set the flag True, return
  ''' C; next read: field holds C, so skip the build, set True again, return C.
  ''' </summary>
  ReadOnly Property TaxReturn_Client As TELRAREL.Common.DAL.Silos.TaxReturn_Client.API
    Get
      If _taxReturn_Client Is Nothing Then _taxReturn_Client = New TELRAREL.Common.DAL.Silos.TaxReturn_Client.API(DBConnection.AppDbCredentials)
      _taxReturn_Client_IsInstantiated = True
      Return _taxReturn_Client
    End Get
  End Property

  '
  ' TaxReturn_Commit
  '
  ' Private _taxReturn_Commit As TELRAREL.Common.DAL.Silos.TaxReturn_Commit.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Commit_IsInstantiated As Boolean
    Get
      ' The TaxReturn_Commit getter below sets this flag to True on each read; this reader never
      ' changes it.
      Return _taxReturn_Commit_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_Commit As TELRAREL.Common.DAL.Silos.TaxReturn_Commit.API
    Get
      ' Construction of the Commit API waits for this first read, so a service object on which
      ' this property is never read never builds it.
      If _taxReturn_Commit Is Nothing Then _taxReturn_Commit = New TELRAREL.Common.DAL.Silos.TaxReturn_Commit.API(DBConnection.AppDbCredentials)
      _taxReturn_Commit_IsInstantiated = True
      Return _taxReturn_Commit
    End Get
  End Property

  '
  ' TaxReturn_Complete
  '
  ' Private _taxReturn_Complete As TELRAREL.Common.DAL.Silos.TaxReturn_Complete.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Complete_IsInstantiated As Boolean
    Get
      Return _taxReturn_Complete_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Getter with a construction side effect: the first read builds the Complete API, and every read
  ''' marks it as instantiated.
  ''' </summary>
  ReadOnly Property TaxReturn_Complete As TELRAREL.Common.DAL.Silos.TaxReturn_Complete.API
    Get
      If _taxReturn_Complete Is Nothing Then _taxReturn_Complete = New TELRAREL.Common.DAL.Silos.TaxReturn_Complete.API(DBConnection.AppDbCredentials)
      _taxReturn_Complete_IsInstantiated = True
      ' Nothing in this getter clears the field, so the returned instance stays cached for this
      ' service object.
      Return _taxReturn_Complete
    End Get
  End Property

  '
  ' TaxReturn_Confirm
  '
  ' Private _taxReturn_Confirm As TELRAREL.Common.DAL.Silos.TaxReturn_Confirm.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Confirm_IsInstantiated As Boolean
    Get
      ' Checking this flag does not touch TaxReturn_Confirm, so it can be read before or after the
      ' getter.
      Return _taxReturn_Confirm_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_Confirm As TELRAREL.Common.DAL.Silos.TaxReturn_Confirm.API
    Get
      If _taxReturn_Confirm Is Nothing Then _taxReturn_Confirm = New TELRAREL.Common.DAL.Silos.TaxReturn_Confirm.API(DBConnection.AppDbCredentials)
      ' Set even when the field was already populated; here the value only ever moves to True.
      _taxReturn_Confirm_IsInstantiated = True
      Return _taxReturn_Confirm
    End Get
  End Property

  '
  ' TaxReturn_ConsentEmailSentDateTime
  '
  ' Private _taxReturn_ConsentEmailSentDateTime As TELRAREL.Common.DAL.Silos.TaxReturn_ConsentEmailSentDateTime.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_ConsentEmailSentDateTime_IsInstantiated As Boolean
    Get
      Return _taxReturn_ConsentEmailSentDateTime_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Lazy getter for the ConsentEmailSentDateTime silo, following the same three steps as the
  ''' others: build if Nothing, flag, return.
  ''' </summary>
  ReadOnly Property TaxReturn_ConsentEmailSentDateTime As TELRAREL.Common.DAL.Silos.TaxReturn_ConsentEmailSentDateTime.API
    Get
      If _taxReturn_ConsentEmailSentDateTime Is Nothing Then _taxReturn_ConsentEmailSentDateTime = New TELRAREL.Common.DAL.Silos.TaxReturn_ConsentEmailSentDateTime.API(DBConnection.AppDbCredentials)
      _taxReturn_ConsentEmailSentDateTime_IsInstantiated = True
      ' The returned object is shared by every caller that goes through this AppDBService
      ' instance.
      Return _taxReturn_ConsentEmailSentDateTime
    End Get
  End Property

  '
  ' TaxReturn_Copy
  '
  ' Private _taxReturn_Copy As TELRAREL.Common.DAL.Silos.TaxReturn_Copy.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Copy_IsInstantiated As Boolean
    Get
      ' Flag reader for TaxReturn_Copy; it neither builds nor returns the API.
      Return _taxReturn_Copy_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_Copy As TELRAREL.Common.DAL.Silos.TaxReturn_Copy.API
    Get
      ' If the constructor throws here, the field is left Nothing rather than half-set, since the
      ' assignment only happens after New completes.
      If _taxReturn_Copy Is Nothing Then _taxReturn_Copy = New TELRAREL.Common.DAL.Silos.TaxReturn_Copy.API(DBConnection.AppDbCredentials)
      _taxReturn_Copy_IsInstantiated = True
      Return _taxReturn_Copy
    End Get
  End Property

  '
  ' TaxReturn_CopyFromList
  '
  ' Private _taxReturn_CopyFromList As TELRAREL.Common.DAL.Silos.TaxReturn_CopyFromList.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_CopyFromList_IsInstantiated As Boolean
    Get
      Return _taxReturn_CopyFromList_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Separate from TaxReturn_Copy; the two have distinct API types and cached instances.
  ''' </summary>
  ReadOnly Property TaxReturn_CopyFromList As TELRAREL.Common.DAL.Silos.TaxReturn_CopyFromList.API
    Get
      If _taxReturn_CopyFromList Is Nothing Then _taxReturn_CopyFromList = New TELRAREL.Common.DAL.Silos.TaxReturn_CopyFromList.API(DBConnection.AppDbCredentials)
      ' True after the first read that returns, however many reads follow.
      _taxReturn_CopyFromList_IsInstantiated = True
      Return _taxReturn_CopyFromList
    End Get
  End Property

  '
  ' TaxReturn_CorrespondenceAddress
  '
  ' Private _taxReturn_CorrespondenceAddress As TELRAREL.Common.DAL.Silos.TaxReturn_CorrespondenceAddress.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_CorrespondenceAddress_IsInstantiated As Boolean
    Get
      ' Read-only view of the flag; there is no setter, so callers cannot reset it through this
      ' property.
      Return _taxReturn_CorrespondenceAddress_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_CorrespondenceAddress As TELRAREL.Common.DAL.Silos.TaxReturn_CorrespondenceAddress.API
    Get
      ' Credentials are passed to the constructor once; later reads hand back the object already
      ' built with them.
      If _taxReturn_CorrespondenceAddress Is Nothing Then _taxReturn_CorrespondenceAddress = New TELRAREL.Common.DAL.Silos.TaxReturn_CorrespondenceAddress.API(DBConnection.AppDbCredentials)
      _taxReturn_CorrespondenceAddress_IsInstantiated = True
      Return _taxReturn_CorrespondenceAddress
    End Get
  End Property

  '
  ' TaxReturn_DataSubmissionReport
  '
  ' Private _taxReturn_DataSubmissionReport As TELRAREL.Common.DAL.Silos.TaxReturn_DataSubmissionReport.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_DataSubmissionReport_IsInstantiated As Boolean
    Get
      Return _taxReturn_DataSubmissionReport_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Lazily creates the DataSubmissionReport API on first read and caches it in its field.
  ''' </summary>
  ReadOnly Property TaxReturn_DataSubmissionReport As TELRAREL.Common.DAL.Silos.TaxReturn_DataSubmissionReport.API
    Get
      If _taxReturn_DataSubmissionReport Is Nothing Then _taxReturn_DataSubmissionReport = New TELRAREL.Common.DAL.Silos.TaxReturn_DataSubmissionReport.API(DBConnection.AppDbCredentials)
      ' This is the flag the reader above returns, so both members must keep using the same
      ' backing flag.
      _taxReturn_DataSubmissionReport_IsInstantiated = True
      Return _taxReturn_DataSubmissionReport
    End Get
  End Property

  '
  ' TaxReturn_DataSubmissionReportRequired
  '
  ' Private _taxReturn_DataSubmissionReportRequired As TELRAREL.Common.DAL.Silos.TaxReturn_DataSubmissionReportRequired.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_DataSubmissionReportRequired_IsInstantiated As Boolean
    Get
      ' Reports the flag set by TaxReturn_DataSubmissionReportRequired, not the one for
      ' TaxReturn_DataSubmissionReport.
      Return _taxReturn_DataSubmissionReportRequired_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_DataSubmissionReportRequired As TELRAREL.Common.DAL.Silos.TaxReturn_DataSubmissionReportRequired.API
    Get
      ' Builds its own instance; an existing DataSubmissionReport API does not satisfy this check.
      If _taxReturn_DataSubmissionReportRequired Is Nothing Then _taxReturn_DataSubmissionReportRequired = New TELRAREL.Common.DAL.Silos.TaxReturn_DataSubmissionReportRequired.API(DBConnection.AppDbCredentials)
      _taxReturn_DataSubmissionReportRequired_IsInstantiated = True
      Return _taxReturn_DataSubmissionReportRequired
    End Get
  End Property

  '
  ' TaxReturn_DateLeftUS
  '
  ' Private _taxReturn_DateLeftUS As TELRAREL.Common.DAL.Silos.TaxReturn_DateLeftUS.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_DateLeftUS_IsInstantiated As Boolean
    Get
      Return _taxReturn_DateLeftUS_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Each read after the first costs one Nothing check, one flag write and a return; the getter
  ''' calls no constructor then.
  ''' </summary>
  ReadOnly Property TaxReturn_DateLeftUS As TELRAREL.Common.DAL.Silos.TaxReturn_DateLeftUS.API
    Get
      If _taxReturn_DateLeftUS Is Nothing Then _taxReturn_DateLeftUS = New TELRAREL.Common.DAL.Silos.TaxReturn_DateLeftUS.API(DBConnection.AppDbCredentials)
      _taxReturn_DateLeftUS_IsInstantiated = True
      Return _taxReturn_DateLeftUS
    End Get
  End Property

  '
  ' TaxReturn_Dependent
  '
  ' Private _taxReturn_Dependent As TELRAREL.Common.DAL.Silos.TaxReturn_Dependent.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Dependent_IsInstantiated As Boolean
    Get
      ' Read this instead of TaxReturn_Dependent when only the existence of the API matters,
      ' because the getter would create it.
      Return _taxReturn_Dependent_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_Dependent As TELRAREL.Common.DAL.Silos.TaxReturn_Dependent.API
    Get
      ' A non-Nothing field skips construction entirely.
      If _taxReturn_Dependent Is Nothing Then _taxReturn_Dependent = New TELRAREL.Common.DAL.Silos.TaxReturn_Dependent.API(DBConnection.AppDbCredentials)
      _taxReturn_Dependent_IsInstantiated = True
      Return _taxReturn_Dependent
    End Get
  End Property

  '
  ' TaxReturn_DependentExpense
  '
  ' Private _taxReturn_DependentExpense As TELRAREL.Common.DAL.Silos.TaxReturn_DependentExpense.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_DependentExpense_IsInstantiated As Boolean
    Get
      Return _taxReturn_DependentExpense_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Not derived from TaxReturn_Dependent; it builds its own API from the same credentials.
  ''' </summary>
  ReadOnly Property TaxReturn_DependentExpense As TELRAREL.Common.DAL.Silos.TaxReturn_DependentExpense.API
    Get
      If _taxReturn_DependentExpense Is Nothing Then _taxReturn_DependentExpense = New TELRAREL.Common.DAL.Silos.TaxReturn_DependentExpense.API(DBConnection.AppDbCredentials)
      ' The flag update runs on cached reads too, so it stays True once set.
      _taxReturn_DependentExpense_IsInstantiated = True
      Return _taxReturn_DependentExpense
    End Get
  End Property

  '
  ' TaxReturn_EducationExpense
  '
  ' Private _taxReturn_EducationExpense As TELRAREL.Common.DAL.Silos.TaxReturn_EducationExpense.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_EducationExpense_IsInstantiated As Boolean
    Get
      ' No construction and no credential lookup happen when this is read.
      Return _taxReturn_EducationExpense_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_EducationExpense As TELRAREL.Common.DAL.Silos.TaxReturn_EducationExpense.API
    Get
      ' The credentials value is read at the moment of first use, not when the AppDBService object
      ' is created.
      If _taxReturn_EducationExpense Is Nothing Then _taxReturn_EducationExpense = New TELRAREL.Common.DAL.Silos.TaxReturn_EducationExpense.API(DBConnection.AppDbCredentials)
      _taxReturn_EducationExpense_IsInstantiated = True
      Return _taxReturn_EducationExpense
    End Get
  End Property

  '
  ' TaxReturn_Expenses
  '
  ' Private _taxReturn_Expenses As TELRAREL.Common.DAL.Silos.TaxReturn_Expenses.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Expenses_IsInstantiated As Boolean
    Get
      Return _taxReturn_Expenses_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Returns a single cached Expenses API per service object; the first read builds it.
  ''' </summary>
  ReadOnly Property TaxReturn_Expenses As TELRAREL.Common.DAL.Silos.TaxReturn_Expenses.API
    Get
      If _taxReturn_Expenses Is Nothing Then _taxReturn_Expenses = New TELRAREL.Common.DAL.Silos.TaxReturn_Expenses.API(DBConnection.AppDbCredentials)
      ' Reached only when the If line did not throw, which keeps a True flag in step with a
      ' non-Nothing field.
      _taxReturn_Expenses_IsInstantiated = True
      Return _taxReturn_Expenses
    End Get
  End Property

  '
  ' TaxReturn_FATCAAsset
  '
  ' Private _taxReturn_FATCAAsset As TELRAREL.Common.DAL.Silos.TaxReturn_FATCAAsset.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_FATCAAsset_IsInstantiated As Boolean
    Get
      ' Returns the FATCAAsset flag unchanged.
      Return _taxReturn_FATCAAsset_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_FATCAAsset As TELRAREL.Common.DAL.Silos.TaxReturn_FATCAAsset.API
    Get
      ' The assignment happens only on the Nothing branch; the already-built case falls straight
      ' through.
      If _taxReturn_FATCAAsset Is Nothing Then _taxReturn_FATCAAsset = New TELRAREL.Common.DAL.Silos.TaxReturn_FATCAAsset.API(DBConnection.AppDbCredentials)
      _taxReturn_FATCAAsset_IsInstantiated = True
      Return _taxReturn_FATCAAsset
    End Get
  End Property

  '
  ' TaxReturn_FBAR
  '
  ' Private _taxReturn_FBAR As TELRAREL.Common.DAL.Silos.TaxReturn_FBAR.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_FBAR_IsInstantiated As Boolean
    Get
      Return _taxReturn_FBAR_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Lazy FBAR API accessor; distinct from TaxReturn_FBARAsset below, which has its own field and
  ''' flag.
  ''' </summary>
  ReadOnly Property TaxReturn_FBAR As TELRAREL.Common.DAL.Silos.TaxReturn_FBAR.API
    Get
      If _taxReturn_FBAR Is Nothing Then _taxReturn_FBAR = New TELRAREL.Common.DAL.Silos.TaxReturn_FBAR.API(DBConnection.AppDbCredentials)
      ' Marks this silo as touched; the marker is not tied to any other silo's flag.
      _taxReturn_FBAR_IsInstantiated = True
      Return _taxReturn_FBAR
    End Get
  End Property

  '
  ' TaxReturn_FBARAsset
  '
  ' Private _taxReturn_FBARAsset As TELRAREL.Common.DAL.Silos.TaxReturn_FBARAsset.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_FBARAsset_IsInstantiated As Boolean
    Get
      ' Side-effect-free check for TaxReturn_FBARAsset.
      Return _taxReturn_FBARAsset_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_FBARAsset As TELRAREL.Common.DAL.Silos.TaxReturn_FBARAsset.API
    Get
      If _taxReturn_FBARAsset Is Nothing Then _taxReturn_FBARAsset = New TELRAREL.Common.DAL.Silos.TaxReturn_FBARAsset.API(DBConnection.AppDbCredentials)
      _taxReturn_FBARAsset_IsInstantiated = True
      ' Every successful read returns the same reference.
      Return _taxReturn_FBARAsset
    End Get
  End Property

  '
  ' TaxReturn_FEIE
  '
  ' Private _taxReturn_FEIE As TELRAREL.Common.DAL.Silos.TaxReturn_FEIE.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_FEIE_IsInstantiated As Boolean
    Get
      Return _taxReturn_FEIE_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' The first read builds the FEIE API with AppDbCredentials; later reads reuse it.
  ''' </summary>
  ReadOnly Property TaxReturn_FEIE As TELRAREL.Common.DAL.Silos.TaxReturn_FEIE.API
    Get
      ' Example: if construction throws on read 1, read 2 finds the field still Nothing and tries
      ' again with the credentials current at that moment.
      If _taxReturn_FEIE Is Nothing Then _taxReturn_FEIE = New TELRAREL.Common.DAL.Silos.TaxReturn_FEIE.API(DBConnection.AppDbCredentials)
      _taxReturn_FEIE_IsInstantiated = True
      Return _taxReturn_FEIE
    End Get
  End Property

  '
  ' TaxReturn_FEIEExpense
  '
  ' Private _taxReturn_FEIEExpense As TELRAREL.Common.DAL.Silos.TaxReturn_FEIEExpense.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_FEIEExpense_IsInstantiated As Boolean
    Get
      ' Separate flag from TaxReturn_FEIE; reading TaxReturn_FEIE leaves this one as it was.
      Return _taxReturn_FEIEExpense_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_FEIEExpense As TELRAREL.Common.DAL.Silos.TaxReturn_FEIEExpense.API
    Get
      If _taxReturn_FEIEExpense Is Nothing Then _taxReturn_FEIEExpense = New TELRAREL.Common.DAL.Silos.TaxReturn_FEIEExpense.API(DBConnection.AppDbCredentials)
      ' Set on every read, not just the one that builds.
      _taxReturn_FEIEExpense_IsInstantiated = True
      Return _taxReturn_FEIEExpense
    End Get
  End Property

  '
  ' TaxReturn_Filing
  '
  ' Private _taxReturn_Filing As TELRAREL.Common.DAL.Silos.TaxReturn_Filing.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Filing_IsInstantiated As Boolean
    Get
      Return _taxReturn_Filing_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Reading this property creates the Filing API if needed; to test for it without creating it,
  ''' read TaxReturn_Filing_IsInstantiated.
  ''' </summary>
  ReadOnly Property TaxReturn_Filing As TELRAREL.Common.DAL.Silos.TaxReturn_Filing.API
    Get
      If _taxReturn_Filing Is Nothing Then _taxReturn_Filing = New TELRAREL.Common.DAL.Silos.TaxReturn_Filing.API(DBConnection.AppDbCredentials)
      _taxReturn_Filing_IsInstantiated = True
      Return _taxReturn_Filing
    End Get
  End Property

  '
  ' TaxReturn_FrontloadChecklistReport
  '
  ' Private _taxReturn_FrontloadChecklistReport As TELRAREL.Common.DAL.Silos.TaxReturn_FrontloadChecklistReport.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_FrontloadChecklistReport_IsInstantiated As Boolean
    Get
      ' Only the flag; the report API is not built by this reader.
      Return _taxReturn_FrontloadChecklistReport_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_FrontloadChecklistReport As TELRAREL.Common.DAL.Silos.TaxReturn_FrontloadChecklistReport.API
    Get
      ' Built once and kept; nothing in this getter replaces an existing instance.
      If _taxReturn_FrontloadChecklistReport Is Nothing Then _taxReturn_FrontloadChecklistReport = New TELRAREL.Common.DAL.Silos.TaxReturn_FrontloadChecklistReport.API(DBConnection.AppDbCredentials)
      _taxReturn_FrontloadChecklistReport_IsInstantiated = True
      Return _taxReturn_FrontloadChecklistReport
    End Get
  End Property

  '
  ' TaxReturn_Gift
  '
  ' Private _taxReturn_Gift As TELRAREL.Common.DAL.Silos.TaxReturn_Gift.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Gift_IsInstantiated As Boolean
    Get
      Return _taxReturn_Gift_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Lazy getter for the Gift silo; the creation cost is paid on first access only.
  ''' </summary>
  ReadOnly Property TaxReturn_Gift As TELRAREL.Common.DAL.Silos.TaxReturn_Gift.API
    Get
      If _taxReturn_Gift Is Nothing Then _taxReturn_Gift = New TELRAREL.Common.DAL.Silos.TaxReturn_Gift.API(DBConnection.AppDbCredentials)
      ' A True value here means construction succeeded at least once for this service object.
      _taxReturn_Gift_IsInstantiated = True
      Return _taxReturn_Gift
    End Get
  End Property

  '
  ' TaxReturn_Health
  '
  ' Private _taxReturn_Health As TELRAREL.Common.DAL.Silos.TaxReturn_Health.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Health_IsInstantiated As Boolean
    Get
      ' Returns the Health flag without side effects.
      Return _taxReturn_Health_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_Health As TELRAREL.Common.DAL.Silos.TaxReturn_Health.API
    Get
      ' Guarded creation: a second read finds the field set and skips New.
      If _taxReturn_Health Is Nothing Then _taxReturn_Health = New TELRAREL.Common.DAL.Silos.TaxReturn_Health.API(DBConnection.AppDbCredentials)
      _taxReturn_Health_IsInstantiated = True
      Return _taxReturn_Health
    End Get
  End Property

  '
  ' TaxReturn_HomeHistory
  '
  ' Private _taxReturn_HomeHistory As TELRAREL.Common.DAL.Silos.TaxReturn_HomeHistory.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_HomeHistory_IsInstantiated As Boolean
    Get
      Return _taxReturn_HomeHistory_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Same cache-on-first-read behaviour; the HomeHistory API is shared across all reads on this
  ''' service object.
  ''' </summary>
  ReadOnly Property TaxReturn_HomeHistory As TELRAREL.Common.DAL.Silos.TaxReturn_HomeHistory.API
    Get
      If _taxReturn_HomeHistory Is Nothing Then _taxReturn_HomeHistory = New TELRAREL.Common.DAL.Silos.TaxReturn_HomeHistory.API(DBConnection.AppDbCredentials)
      ' Placed after the guarded assignment so a failed construction leaves the flag untouched.
      _taxReturn_HomeHistory_IsInstantiated = True
      Return _taxReturn_HomeHistory
    End Get
  End Property

  '
  ' TaxReturn_Household
  '
  ' Private _taxReturn_Household As TELRAREL.Common.DAL.Silos.TaxReturn_Household.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Household_IsInstantiated As Boolean
    Get
      ' Household flag reader; it cannot create the API.
      Return _taxReturn_Household_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_Household As TELRAREL.Common.DAL.Silos.TaxReturn_Household.API
    Get
      If _taxReturn_Household Is Nothing Then _taxReturn_Household = New TELRAREL.Common.DAL.Silos.TaxReturn_Household.API(DBConnection.AppDbCredentials)
      _taxReturn_Household_IsInstantiated = True
      ' The cached instance is returned even on the read that created it, so first and later reads
      ' behave the same for callers.
      Return _taxReturn_Household
    End Get
  End Property

  '
  ' TaxReturn_HSAContribution
  '
  ' Private _taxReturn_HSAContribution As TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_HSAContribution_IsInstantiated As Boolean
    Get
      Return _taxReturn_HSAContribution_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Separate from TaxReturn_HSADistribution; each has its own cached API.
  ''' </summary>
  ReadOnly Property TaxReturn_HSAContribution As TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.API
    Get
      ' Only a Nothing field leads to New; AppDbCredentials is not read otherwise.
      If _taxReturn_HSAContribution Is Nothing Then _taxReturn_HSAContribution = New TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution.API(DBConnection.AppDbCredentials)
      _taxReturn_HSAContribution_IsInstantiated = True
      Return _taxReturn_HSAContribution
    End Get
  End Property

  '
  ' TaxReturn_HSADistribution
  '
  ' Private _taxReturn_HSADistribution As TELRAREL.Common.DAL.Silos.TaxReturn_HSADistribution.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_HSADistribution_IsInstantiated As Boolean
    Get
      ' Checks for the HSADistribution API without building it.
      Return _taxReturn_HSADistribution_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_HSADistribution As TELRAREL.Common.DAL.Silos.TaxReturn_HSADistribution.API
    Get
      If _taxReturn_HSADistribution Is Nothing Then _taxReturn_HSADistribution = New TELRAREL.Common.DAL.Silos.TaxReturn_HSADistribution.API(DBConnection.AppDbCredentials)
      ' Idempotent: after the first read the value stays True.
      _taxReturn_HSADistribution_IsInstantiated = True
      Return _taxReturn_HSADistribution
    End Get
  End Property

  '
  ' TaxReturn_IPPIN
  '
  ' Private _taxReturn_IPPIN As TELRAREL.Common.DAL.Silos.TaxReturn_IPPIN.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_IPPIN_IsInstantiated As Boolean
    Get
      Return _taxReturn_IPPIN_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' First access constructs the IPPIN API from the shared credentials; the result is cached for
  ''' later reads.
  ''' </summary>
  ReadOnly Property TaxReturn_IPPIN As TELRAREL.Common.DAL.Silos.TaxReturn_IPPIN.API
    Get
      If _taxReturn_IPPIN Is Nothing Then _taxReturn_IPPIN = New TELRAREL.Common.DAL.Silos.TaxReturn_IPPIN.API(DBConnection.AppDbCredentials)
      _taxReturn_IPPIN_IsInstantiated = True
      Return _taxReturn_IPPIN
    End Get
  End Property

  '
  ' TaxReturn_IRAAccount
  '
  ' Private _taxReturn_IRAAccount As TELRAREL.Common.DAL.Silos.TaxReturn_IRAAccount.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_IRAAccount_IsInstantiated As Boolean
    Get
      ' Returns the IRAAccount flag only.
      Return _taxReturn_IRAAccount_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_IRAAccount As TELRAREL.Common.DAL.Silos.TaxReturn_IRAAccount.API
    Get
      ' The API is created with the credentials in effect at first read; the getter never passes
      ' DBConnection.AppDbCredentials to an instance already built.
      If _taxReturn_IRAAccount Is Nothing Then _taxReturn_IRAAccount = New TELRAREL.Common.DAL.Silos.TaxReturn_IRAAccount.API(DBConnection.AppDbCredentials)
      _taxReturn_IRAAccount_IsInstantiated = True
      Return _taxReturn_IRAAccount
    End Get
  End Property

  '
  ' TaxReturn_IRSConsent1
  '
  ' Private _taxReturn_IRSConsent1 As TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_IRSConsent1_IsInstantiated As Boolean
    Get
      Return _taxReturn_IRSConsent1_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Distinct from TaxReturn_IRSConsent2: the two getters build different API types and keep
  ''' separate caches.
  ''' </summary>
  ReadOnly Property TaxReturn_IRSConsent1 As TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1.API
    Get
      If _taxReturn_IRSConsent1 Is Nothing Then _taxReturn_IRSConsent1 = New TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1.API(DBConnection.AppDbCredentials)
      ' Marks this silo only; TaxReturn_IRSConsent2_IsInstantiated is unaffected.
      _taxReturn_IRSConsent1_IsInstantiated = True
      Return _taxReturn_IRSConsent1
    End Get
  End Property

  '
  ' TaxReturn_IRSConsent2
  '
  ' Private _taxReturn_IRSConsent2 As TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent2.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_IRSConsent2_IsInstantiated As Boolean
    Get
      ' Reports the flag for the IRSConsent2 silo without creating its API.
      Return _taxReturn_IRSConsent2_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_IRSConsent2 As TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent2.API
    Get
      ' Created independently of TaxReturn_IRSConsent1 even though both receive the same
      ' credentials value.
      If _taxReturn_IRSConsent2 Is Nothing Then _taxReturn_IRSConsent2 = New TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent2.API(DBConnection.AppDbCredentials)
      _taxReturn_IRSConsent2_IsInstantiated = True
      Return _taxReturn_IRSConsent2
    End Get
  End Property

  '
  ' TaxReturn_IRSStimulusPayment
  '
  ' Private _taxReturn_IRSStimulusPayment As TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_IRSStimulusPayment_IsInstantiated As Boolean
    Get
      Return _taxReturn_IRSStimulusPayment_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Lazy IRSStimulusPayment accessor; one instance per service object.
  ''' </summary>
  ReadOnly Property TaxReturn_IRSStimulusPayment As TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.API
    Get
      If _taxReturn_IRSStimulusPayment Is Nothing Then _taxReturn_IRSStimulusPayment = New TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment.API(DBConnection.AppDbCredentials)
      ' Written after construction, so it never claims an instance that failed to build.
      _taxReturn_IRSStimulusPayment_IsInstantiated = True
      Return _taxReturn_IRSStimulusPayment
    End Get
  End Property

  '
  ' TaxReturn_ISA
  '
  ' Private _taxReturn_ISA As TELRAREL.Common.DAL.Silos.TaxReturn_ISA.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_ISA_IsInstantiated As Boolean
    Get
      ' ISA flag reader; no construction.
      Return _taxReturn_ISA_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_ISA As TELRAREL.Common.DAL.Silos.TaxReturn_ISA.API
    Get
      ' Construction only when the field is Nothing; otherwise the earlier instance is reused.
      If _taxReturn_ISA Is Nothing Then _taxReturn_ISA = New TELRAREL.Common.DAL.Silos.TaxReturn_ISA.API(DBConnection.AppDbCredentials)
      _taxReturn_ISA_IsInstantiated = True
      Return _taxReturn_ISA
    End Get
  End Property

  '
  ' TaxReturn_IsConfirmNotification
  '
  ' Private _taxReturn_IsConfirmNotification As TELRAREL.Common.DAL.Silos.TaxReturn_IsConfirmNotification.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_IsConfirmNotification_IsInstantiated As Boolean
    Get
      Return _taxReturn_IsConfirmNotification_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Although the silo name starts with Is, this returns an API object, not a Boolean; the Boolean
  ''' status is in the _IsInstantiated reader above.
  ''' </summary>
  ReadOnly Property TaxReturn_IsConfirmNotification As TELRAREL.Common.DAL.Silos.TaxReturn_IsConfirmNotification.API
    Get
      If _taxReturn_IsConfirmNotification Is Nothing Then _taxReturn_IsConfirmNotification = New TELRAREL.Common.DAL.Silos.TaxReturn_IsConfirmNotification.API(DBConnection.AppDbCredentials)
      ' The flag marks the API as created; it carries no confirm-notification value of its own.
      _taxReturn_IsConfirmNotification_IsInstantiated = True
      Return _taxReturn_IsConfirmNotification
    End Get
  End Property

  '
  ' TaxReturn_IsConsentEmailRequired
  '
  ' Private _taxReturn_IsConsentEmailRequired As TELRAREL.Common.DAL.Silos.TaxReturn_IsConsentEmailRequired.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_IsConsentEmailRequired_IsInstantiated As Boolean
    Get
      ' Like the other readers, it reports only the flag and takes no value from the API.
      Return _taxReturn_IsConsentEmailRequired_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Returns the API object for this silo, not a Boolean answer, despite the Is prefix in its name.
  ''' </summary>
  ReadOnly Property TaxReturn_IsConsentEmailRequired As TELRAREL.Common.DAL.Silos.TaxReturn_IsConsentEmailRequired.API
    Get
      If _taxReturn_IsConsentEmailRequired Is Nothing Then _taxReturn_IsConsentEmailRequired = New TELRAREL.Common.DAL.Silos.TaxReturn_IsConsentEmailRequired.API(DBConnection.AppDbCredentials)
      _taxReturn_IsConsentEmailRequired_IsInstantiated = True
      Return _taxReturn_IsConsentEmailRequired
    End Get
  End Property

  '
  ' TaxReturn_LastTaxFileYear
  '
  ' Private _taxReturn_LastTaxFileYear As TELRAREL.Common.DAL.Silos.TaxReturn_LastTaxFileYear.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_LastTaxFileYear_IsInstantiated As Boolean
    Get
      Return _taxReturn_LastTaxFileYear_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' Builds the LastTaxFileYear API on first read and reuses it afterwards.
  ''' </summary>
  ReadOnly Property TaxReturn_LastTaxFileYear As TELRAREL.Common.DAL.Silos.TaxReturn_LastTaxFileYear.API
    Get
      If _taxReturn_LastTaxFileYear Is Nothing Then _taxReturn_LastTaxFileYear = New TELRAREL.Common.DAL.Silos.TaxReturn_LastTaxFileYear.API(DBConnection.AppDbCredentials)
      ' Every read sets True; only the first changes it.
      _taxReturn_LastTaxFileYear_IsInstantiated = True
      Return _taxReturn_LastTaxFileYear
    End Get
  End Property

  '
  ' TaxReturn_LifeInsurance
  '
  ' Private _taxReturn_LifeInsurance As TELRAREL.Common.DAL.Silos.TaxReturn_LifeInsurance.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_LifeInsurance_IsInstantiated As Boolean
    Get
      ' LifeInsurance flag only; the API field is left alone.
      Return _taxReturn_LifeInsurance_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_LifeInsurance As TELRAREL.Common.DAL.Silos.TaxReturn_LifeInsurance.API
    Get
      ' If construction throws, no instance is cached and the exception propagates to whoever read
      ' the property.
      If _taxReturn_LifeInsurance Is Nothing Then _taxReturn_LifeInsurance = New TELRAREL.Common.DAL.Silos.TaxReturn_LifeInsurance.API(DBConnection.AppDbCredentials)
      _taxReturn_LifeInsurance_IsInstantiated = True
      Return _taxReturn_LifeInsurance
    End Get
  End Property

  '
  ' TaxReturn_List
  '
  ' Private _taxReturn_List As TELRAREL.Common.DAL.Silos.TaxReturn_List.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_List_IsInstantiated As Boolean
    Get
      Return _taxReturn_List_IsInstantiated
    End Get
  End Property
  ''' <summary>
  ''' One cached List API per service object; the first read builds it.
  ''' </summary>
  ReadOnly Property TaxReturn_List As TELRAREL.Common.DAL.Silos.TaxReturn_List.API
    Get
      If _taxReturn_List Is Nothing Then _taxReturn_List = New TELRAREL.Common.DAL.Silos.TaxReturn_List.API(DBConnection.AppDbCredentials)
      ' The flag update follows the guarded creation so it matches the field.
      _taxReturn_List_IsInstantiated = True
      Return _taxReturn_List
    End Get
  End Property

  '
  ' TaxReturn_Main
  '
  ' Private _taxReturn_Main As TELRAREL.Common.DAL.Silos.TaxReturn_Main.API ' repeat: declared in AppDBService.vb
  ReadOnly Property TaxReturn_Main_IsInstantiated As Boolean
    Get
      ' Reports whether TaxReturn_Main has been read successfully, without building it.
      Return _taxReturn_Main_IsInstantiated
    End Get
  End Property
  ReadOnly Property TaxReturn_Main As TELRAREL.Common.DAL.Silos.TaxReturn_Main.API
    Get
      ' Example: reading TaxReturn_Main twice calls New once; both reads return the same object
      ' and leave the flag True.
      If _taxReturn_Main Is Nothing Then _taxReturn_Main = New TELRAREL.Common.DAL.Silos.TaxReturn_Main.API(DBConnection.AppDbCredentials)
      _taxReturn_Main_IsInstantiated = True
      Return _taxReturn_Main
    End Get
  End Property

  '
  ' TaxReturn_MaritalStatus
  '
  ' Private _taxReturn_MaritalStatus As TELRAREL.Common.DAL.Silos.TaxReturn_MaritalStatus.API ' repeat: declared in AppDBService.vb
  ''' <summary>
  ''' Reading this creates no MaritalStatus API. It only returns the backing flag's current value.
  ''' </summary>
  ReadOnly Property TaxReturn_MaritalStatus_IsInstantiated As Boolean
    Get
      ' This reader never writes the flag; it returns whatever value was last stored in it.
      Return _taxReturn_MaritalStatus_IsInstantiated
    End Get
  End Property

End Class
End Namespace
