Imports TELRAREL.Common.DAL.Shared
Namespace DAL

Partial Public Class AppDBService
#Region "Create Methods & Properties"
	''' <summary>
	''' Declared WithEvents, so any Handles clause for this handler elsewhere in the partial class
	''' is attached when the field is assigned below.
	''' </summary>
	' Private WithEvents _giftCorpType As DAL.Silos.GiftCorpType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' This is a lazy accessor. The first read builds the handler, and every later read returns
	''' that same instance for the life of this service object.
	''' </summary>
	Public ReadOnly Property GiftCorpType As DAL.Silos.GiftCorpType.API
		Get
			' DBConnection.AppDbCredentials is read only while the field is Nothing, so later
			' reads never pass credentials again.
			If _giftCorpType Is Nothing Then _giftCorpType = New DAL.Silos.GiftCorpType.API(DBConnection.AppDbCredentials)
			' This runs on every read, not only the first, so the flag records that the property
			' has been read at all.
			_giftCorpType_IsInstantiated = True
			Return _giftCorpType
		End Get
	End Property

	' Private WithEvents _helpText As DAL.Silos.HelpText.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Same lazy pattern as GiftCorpType. The HelpText constructor hands the credentials to its
	''' static-list base.
	''' </summary>
	Public ReadOnly Property HelpText As DAL.Silos.HelpText.API
		Get
			' A new handler is built only when the field is Nothing, so one HelpText.API serves
			' every caller of this service.
			If _helpText Is Nothing Then _helpText = New DAL.Silos.HelpText.API(DBConnection.AppDbCredentials)
			_helpText_IsInstantiated = True
			Return _helpText
		End Get
	End Property
	''' <summary>
	''' Reading this flag does not create the handler, so callers can test for earlier use without
	''' building anything.
	''' </summary>
	Public ReadOnly Property HelpText_IsInstantiated As Boolean
		Get
			Return _helpText_IsInstantiated
		End Get
	End Property

	' Private WithEvents _helpText_All As DAL.Silos.HelpText_All.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Returns the single HelpText_All handler, building it on the first read.
	''' </summary>
	Public ReadOnly Property HelpText_All As DAL.Silos.HelpText_All.API
		Get
			If _helpText_All Is Nothing Then _helpText_All = New DAL.Silos.HelpText_All.API(DBConnection.AppDbCredentials)
			_helpText_All_IsInstantiated = True
			Return _helpText_All
		End Get
	End Property
	''' <summary>
	''' True once HelpText_All has been read. Checking it never triggers creation.
	''' </summary>
	Public ReadOnly Property HelpText_All_IsInstantiated As Boolean
		Get
			Return _helpText_All_IsInstantiated
		End Get
	End Property

	' Private WithEvents _hourOfDay As DAL.Silos.HourOfDay.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Builds the HourOfDay static-list handler on first read and reuses it afterwards.
	''' </summary>
	Public ReadOnly Property HourOfDay As DAL.Silos.HourOfDay.API
		Get
			If _hourOfDay Is Nothing Then _hourOfDay = New DAL.Silos.HourOfDay.API(DBConnection.AppDbCredentials)
			_hourOfDay_IsInstantiated = True
			Return _hourOfDay
		End Get
	End Property
	''' <summary>
	''' Stays False until HourOfDay is read, even if other handlers already exist.
	''' </summary>
	Public ReadOnly Property HourOfDay_IsInstantiated As Boolean
		Get
			Return _hourOfDay_IsInstantiated
		End Get
	End Property

	' Private WithEvents _hSACoverageType As DAL.Silos.HSACoverageType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' HSACoverageType's handler is also an ILookupListDAL, and callers of that interface get this
	''' same shared instance.
	''' </summary>
	Public ReadOnly Property HSACoverageType As DAL.Silos.HSACoverageType.API
		Get
			If _hSACoverageType Is Nothing Then _hSACoverageType = New DAL.Silos.HSACoverageType.API(DBConnection.AppDbCredentials)
			_hSACoverageType_IsInstantiated = True
			Return _hSACoverageType
		End Get
	End Property
	''' <summary>
	''' The flag and the field are set together in the getter, so True means the field is no longer
	''' Nothing.
	''' </summary>
	Public ReadOnly Property HSACoverageType_IsInstantiated As Boolean
		Get
			Return _hSACoverageType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _identityType As DAL.Silos.IdentityType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Lazily creates the IdentityType lookup handler with the app credentials.
	''' </summary>
	Public ReadOnly Property IdentityType As DAL.Silos.IdentityType.API
		Get
			If _identityType Is Nothing Then _identityType = New DAL.Silos.IdentityType.API(DBConnection.AppDbCredentials)
			_identityType_IsInstantiated = True
			Return _identityType
		End Get
	End Property
	''' <summary>
	''' Reports prior access only. It cannot be reset through this property.
	''' </summary>
	Public ReadOnly Property IdentityType_IsInstantiated As Boolean
		Get
			Return _identityType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _improvementType As DAL.Silos.ImprovementType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' ImprovementType is created once here and then shared by every caller of this service.
	''' </summary>
	Public ReadOnly Property ImprovementType As DAL.Silos.ImprovementType.API
		Get
			If _improvementType Is Nothing Then _improvementType = New DAL.Silos.ImprovementType.API(DBConnection.AppDbCredentials)
			_improvementType_IsInstantiated = True
			Return _improvementType
		End Get
	End Property
	''' <summary>
	''' True after the first read of ImprovementType.
	''' </summary>
	Public ReadOnly Property ImprovementType_IsInstantiated As Boolean
		Get
			Return _improvementType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _incomeType As DAL.Silos.IncomeType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' IncomeType's lookup handler is built on demand, never when the service itself is
	''' constructed.
	''' </summary>
	Public ReadOnly Property IncomeType As DAL.Silos.IncomeType.API
		Get
			If _incomeType Is Nothing Then _incomeType = New DAL.Silos.IncomeType.API(DBConnection.AppDbCredentials)
			_incomeType_IsInstantiated = True
			Return _incomeType
		End Get
	End Property
	''' <summary>
	''' Reads the flag without touching the handler.
	''' </summary>
	Public ReadOnly Property IncomeType_IsInstantiated As Boolean
		Get
			Return _incomeType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _iRAType As DAL.Silos.IRAType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Creates the IRAType handler on its first read; every later read returns the same object.
	''' </summary>
	Public ReadOnly Property IRAType As DAL.Silos.IRAType.API
		Get
			If _iRAType Is Nothing Then _iRAType = New DAL.Silos.IRAType.API(DBConnection.AppDbCredentials)
			_iRAType_IsInstantiated = True
			Return _iRAType
		End Get
	End Property
	''' <summary>
	''' True once IRAType has been read.
	''' </summary>
	Public ReadOnly Property IRAType_IsInstantiated As Boolean
		Get
			Return _iRAType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _iSAType As DAL.Silos.ISAType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' ISAType is built lazily with DBConnection.AppDbCredentials, like every handler in this
	''' region.
	''' </summary>
	Public ReadOnly Property ISAType As DAL.Silos.ISAType.API
		Get
			If _iSAType Is Nothing Then _iSAType = New DAL.Silos.ISAType.API(DBConnection.AppDbCredentials)
			_iSAType_IsInstantiated = True
			Return _iSAType
		End Get
	End Property
	''' <summary>
	''' Reading this does not create the ISAType handler.
	''' </summary>
	Public ReadOnly Property ISAType_IsInstantiated As Boolean
		Get
			Return _iSAType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _jobTitle As DAL.Silos.JobTitle.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' JobTitle's lookup handler is shared; changes a caller makes to its state are seen by every
	''' other caller of this service.
	''' </summary>
	Public ReadOnly Property JobTitle As DAL.Silos.JobTitle.API
		Get
			If _jobTitle Is Nothing Then _jobTitle = New DAL.Silos.JobTitle.API(DBConnection.AppDbCredentials)
			_jobTitle_IsInstantiated = True
			Return _jobTitle
		End Get
	End Property
	''' <summary>
	''' True after JobTitle has been read at least once.
	''' </summary>
	Public ReadOnly Property JobTitle_IsInstantiated As Boolean
		Get
			Return _jobTitle_IsInstantiated
		End Get
	End Property

	' Private WithEvents _jobTitleGroup As DAL.Silos.JobTitleGroup.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' JobTitleGroup derives from the static-list base but, unlike JobTitle, is not declared as a
	''' lookup-list handler.
	''' </summary>
	Public ReadOnly Property JobTitleGroup As DAL.Silos.JobTitleGroup.API
		Get
			If _jobTitleGroup Is Nothing Then _jobTitleGroup = New DAL.Silos.JobTitleGroup.API(DBConnection.AppDbCredentials)
			_jobTitleGroup_IsInstantiated = True
			Return _jobTitleGroup
		End Get
	End Property
	''' <summary>
	''' Flag set by the JobTitleGroup getter on every read.
	''' </summary>
	Public ReadOnly Property JobTitleGroup_IsInstantiated As Boolean
		Get
			Return _jobTitleGroup_IsInstantiated
		End Get
	End Property

	' Private WithEvents _kPIReportStatus As DAL.Silos.KPIReportStatus.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Builds the KPIReportStatus static-list handler on first read.
	''' </summary>
	Public ReadOnly Property KPIReportStatus As DAL.Silos.KPIReportStatus.API
		Get
			If _kPIReportStatus Is Nothing Then _kPIReportStatus = New DAL.Silos.KPIReportStatus.API(DBConnection.AppDbCredentials)
			_kPIReportStatus_IsInstantiated = True
			Return _kPIReportStatus
		End Get
	End Property
	''' <summary>
	''' False until KPIReportStatus is read.
	''' </summary>
	Public ReadOnly Property KPIReportStatus_IsInstantiated As Boolean
		Get
			Return _kPIReportStatus_IsInstantiated
		End Get
	End Property

	' Private WithEvents _kPIStatus As DAL.Silos.KPIStatus.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' The KPIStatus handler is created once per service object and then reused.
	''' </summary>
	Public ReadOnly Property KPIStatus As DAL.Silos.KPIStatus.API
		Get
			If _kPIStatus Is Nothing Then _kPIStatus = New DAL.Silos.KPIStatus.API(DBConnection.AppDbCredentials)
			_kPIStatus_IsInstantiated = True
			Return _kPIStatus
		End Get
	End Property
	''' <summary>
	''' Checking this never builds the KPIStatus handler.
	''' </summary>
	Public ReadOnly Property KPIStatus_IsInstantiated As Boolean
		Get
			Return _kPIStatus_IsInstantiated
		End Get
	End Property

	' Private WithEvents _lastTaxFileYearType As DAL.Silos.LastTaxFileYearType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' LastTaxFileYearType is built lazily from the app credentials.
	''' </summary>
	Public ReadOnly Property LastTaxFileYearType As DAL.Silos.LastTaxFileYearType.API
		Get
			If _lastTaxFileYearType Is Nothing Then _lastTaxFileYearType = New DAL.Silos.LastTaxFileYearType.API(DBConnection.AppDbCredentials)
			_lastTaxFileYearType_IsInstantiated = True
			Return _lastTaxFileYearType
		End Get
	End Property
	''' <summary>
	''' True once LastTaxFileYearType has been read.
	''' </summary>
	Public ReadOnly Property LastTaxFileYearType_IsInstantiated As Boolean
		Get
			Return _lastTaxFileYearType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _legacyProject As DAL.Silos.LegacyProject.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' LegacyProject's handler supports save and delete, so the shared instance is also the one
	''' that writes.
	''' </summary>
	Public ReadOnly Property LegacyProject As DAL.Silos.LegacyProject.API
		Get
			If _legacyProject Is Nothing Then _legacyProject = New DAL.Silos.LegacyProject.API(DBConnection.AppDbCredentials)
			_legacyProject_IsInstantiated = True
			Return _legacyProject
		End Get
	End Property
	''' <summary>
	''' Records access to LegacyProject without creating it.
	''' </summary>
	Public ReadOnly Property LegacyProject_IsInstantiated As Boolean
		Get
			Return _legacyProject_IsInstantiated
		End Get
	End Property

	' Private WithEvents _legacyProject_CanNotBeConverted As DAL.Silos.LegacyProject_CanNotBeConverted.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Builds the LegacyProject_CanNotBeConverted handler on first read with the app credentials.
	''' </summary>
	Public ReadOnly Property LegacyProject_CanNotBeConverted As DAL.Silos.LegacyProject_CanNotBeConverted.API
		Get
			If _legacyProject_CanNotBeConverted Is Nothing Then _legacyProject_CanNotBeConverted = New DAL.Silos.LegacyProject_CanNotBeConverted.API(DBConnection.AppDbCredentials)
			_legacyProject_CanNotBeConverted_IsInstantiated = True
			Return _legacyProject_CanNotBeConverted
		End Get
	End Property
	''' <summary>
	''' True after LegacyProject_CanNotBeConverted has been read.
	''' </summary>
	Public ReadOnly Property LegacyProject_CanNotBeConverted_IsInstantiated As Boolean
		Get
			Return _legacyProject_CanNotBeConverted_IsInstantiated
		End Get
	End Property

	' Private WithEvents _legacyProject_List As DAL.Silos.LegacyProject_List.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' LegacyProject_List is a static-list handler, created once and reused.
	''' </summary>
	Public ReadOnly Property LegacyProject_List As DAL.Silos.LegacyProject_List.API
		Get
			If _legacyProject_List Is Nothing Then _legacyProject_List = New DAL.Silos.LegacyProject_List.API(DBConnection.AppDbCredentials)
			_legacyProject_List_IsInstantiated = True
			Return _legacyProject_List
		End Get
	End Property
	''' <summary>
	''' False until LegacyProject_List is first read.
	''' </summary>
	Public ReadOnly Property LegacyProject_List_IsInstantiated As Boolean
		Get
			Return _legacyProject_List_IsInstantiated
		End Get
	End Property

	' Private WithEvents _legacyProjectStatus As DAL.Silos.LegacyProjectStatus.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Lazily creates the LegacyProjectStatus list handler.
	''' </summary>
	Public ReadOnly Property LegacyProjectStatus As DAL.Silos.LegacyProjectStatus.API
		Get
			If _legacyProjectStatus Is Nothing Then _legacyProjectStatus = New DAL.Silos.LegacyProjectStatus.API(DBConnection.AppDbCredentials)
			_legacyProjectStatus_IsInstantiated = True
			Return _legacyProjectStatus
		End Get
	End Property
	''' <summary>
	''' Reading this flag does not create the LegacyProjectStatus handler.
	''' </summary>
	Public ReadOnly Property LegacyProjectStatus_IsInstantiated As Boolean
		Get
			Return _legacyProjectStatus_IsInstantiated
		End Get
	End Property

	' Private WithEvents _lifeInsuranceType As DAL.Silos.LifeInsuranceType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' LifeInsuranceType's lookup handler is built on demand and then shared.
	''' </summary>
	Public ReadOnly Property LifeInsuranceType As DAL.Silos.LifeInsuranceType.API
		Get
			If _lifeInsuranceType Is Nothing Then _lifeInsuranceType = New DAL.Silos.LifeInsuranceType.API(DBConnection.AppDbCredentials)
			_lifeInsuranceType_IsInstantiated = True
			Return _lifeInsuranceType
		End Get
	End Property
	''' <summary>
	''' True once LifeInsuranceType has been read.
	''' </summary>
	Public ReadOnly Property LifeInsuranceType_IsInstantiated As Boolean
		Get
			Return _lifeInsuranceType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _livedWith As DAL.Silos.LivedWith.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' LivedWith is created the first time it is read; later reads reuse it.
	''' </summary>
	Public ReadOnly Property LivedWith As DAL.Silos.LivedWith.API
		Get
			If _livedWith Is Nothing Then _livedWith = New DAL.Silos.LivedWith.API(DBConnection.AppDbCredentials)
			_livedWith_IsInstantiated = True
			Return _livedWith
		End Get
	End Property
	''' <summary>
	''' Flag for LivedWith, set on every read of that property.
	''' </summary>
	Public ReadOnly Property LivedWith_IsInstantiated As Boolean
		Get
			Return _livedWith_IsInstantiated
		End Get
	End Property

	' Private WithEvents _localDateTime As DAL.Silos.LocalDateTime.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' LocalDateTime uses the no-get base, yet it is still handed out through the same lazy
	''' accessor.
	''' </summary>
	Public ReadOnly Property LocalDateTime As DAL.Silos.LocalDateTime.API
		Get
			If _localDateTime Is Nothing Then _localDateTime = New DAL.Silos.LocalDateTime.API(DBConnection.AppDbCredentials)
			_localDateTime_IsInstantiated = True
			Return _localDateTime
		End Get
	End Property
	''' <summary>
	''' True after LocalDateTime has been read.
	''' </summary>
	Public ReadOnly Property LocalDateTime_IsInstantiated As Boolean
		Get
			Return _localDateTime_IsInstantiated
		End Get
	End Property

	' Private WithEvents _location As DAL.Silos.Location.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Builds the Location handler on first read with the app credentials.
	''' </summary>
	Public ReadOnly Property Location As DAL.Silos.Location.API
		Get
			If _location Is Nothing Then _location = New DAL.Silos.Location.API(DBConnection.AppDbCredentials)
			_location_IsInstantiated = True
			Return _location
		End Get
	End Property
	''' <summary>
	''' Checking this never creates the Location handler.
	''' </summary>
	Public ReadOnly Property Location_IsInstantiated As Boolean
		Get
			Return _location_IsInstantiated
		End Get
	End Property

	' Private WithEvents _login As DAL.Silos.Login.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Login's handler saves, deletes and serves as a lookup list. Every caller shares this one
	''' instance.
	''' </summary>
	Public ReadOnly Property Login As DAL.Silos.Login.API
		Get
			If _login Is Nothing Then _login = New DAL.Silos.Login.API(DBConnection.AppDbCredentials)
			_login_IsInstantiated = True
			Return _login
		End Get
	End Property
	''' <summary>
	''' True once Login has been read at least once.
	''' </summary>
	Public ReadOnly Property Login_IsInstantiated As Boolean
		Get
			Return _login_IsInstantiated
		End Get
	End Property

	' Private WithEvents _loginSession As DAL.Silos.LoginSession.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' LoginSession uses the no-get base and is built lazily here.
	''' </summary>
	Public ReadOnly Property LoginSession As DAL.Silos.LoginSession.API
		Get
			If _loginSession Is Nothing Then _loginSession = New DAL.Silos.LoginSession.API(DBConnection.AppDbCredentials)
			_loginSession_IsInstantiated = True
			Return _loginSession
		End Get
	End Property
	''' <summary>
	''' Reports whether LoginSession has been read, without creating it.
	''' </summary>
	Public ReadOnly Property LoginSession_IsInstantiated As Boolean
		Get
			Return _loginSession_IsInstantiated
		End Get
	End Property

	' Private WithEvents _loginSession_Overnight As DAL.Silos.LoginSession_Overnight.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' LoginSession_Overnight is a static-list handler, distinct from LoginSession, with its own
	''' field and flag.
	''' </summary>
	Public ReadOnly Property LoginSession_Overnight As DAL.Silos.LoginSession_Overnight.API
		Get
			If _loginSession_Overnight Is Nothing Then _loginSession_Overnight = New DAL.Silos.LoginSession_Overnight.API(DBConnection.AppDbCredentials)
			_loginSession_Overnight_IsInstantiated = True
			Return _loginSession_Overnight
		End Get
	End Property
	''' <summary>
	''' False until LoginSession_Overnight is read.
	''' </summary>
	Public ReadOnly Property LoginSession_Overnight_IsInstantiated As Boolean
		Get
			Return _loginSession_Overnight_IsInstantiated
		End Get
	End Property

	' Private WithEvents _maritalStatus As DAL.Silos.MaritalStatus.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Lazily builds the MaritalStatus lookup handler.
	''' </summary>
	Public ReadOnly Property MaritalStatus As DAL.Silos.MaritalStatus.API
		Get
			If _maritalStatus Is Nothing Then _maritalStatus = New DAL.Silos.MaritalStatus.API(DBConnection.AppDbCredentials)
			_maritalStatus_IsInstantiated = True
			Return _maritalStatus
		End Get
	End Property
	''' <summary>
	''' True once MaritalStatus has been read.
	''' </summary>
	Public ReadOnly Property MaritalStatus_IsInstantiated As Boolean
		Get
			Return _maritalStatus_IsInstantiated
		End Get
	End Property

	' Private WithEvents _monthOfYear As DAL.Silos.MonthOfYear.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' MonthOfYear's lookup handler is built on first read and then reused.
	''' </summary>
	Public ReadOnly Property MonthOfYear As DAL.Silos.MonthOfYear.API
		Get
			If _monthOfYear Is Nothing Then _monthOfYear = New DAL.Silos.MonthOfYear.API(DBConnection.AppDbCredentials)
			_monthOfYear_IsInstantiated = True
			Return _monthOfYear
		End Get
	End Property
	''' <summary>
	''' Reading this does not create the MonthOfYear handler.
	''' </summary>
	Public ReadOnly Property MonthOfYear_IsInstantiated As Boolean
		Get
			Return _monthOfYear_IsInstantiated
		End Get
	End Property

	' Private WithEvents _nationalityType As DAL.Silos.NationalityType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' NationalityType is created once here and then shared by every caller.
	''' </summary>
	Public ReadOnly Property NationalityType As DAL.Silos.NationalityType.API
		Get
			If _nationalityType Is Nothing Then _nationalityType = New DAL.Silos.NationalityType.API(DBConnection.AppDbCredentials)
			_nationalityType_IsInstantiated = True
			Return _nationalityType
		End Get
	End Property
	''' <summary>
	''' True after NationalityType has been read.
	''' </summary>
	Public ReadOnly Property NationalityType_IsInstantiated As Boolean
		Get
			Return _nationalityType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _office As DAL.Silos.Office.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' The Office handler saves and deletes. The single shared instance performs those writes for
	''' every caller.
	''' </summary>
	Public ReadOnly Property Office As DAL.Silos.Office.API
		Get
			If _office Is Nothing Then _office = New DAL.Silos.Office.API(DBConnection.AppDbCredentials)
			_office_IsInstantiated = True
			Return _office
		End Get
	End Property
	''' <summary>
	''' Flag for Office, set each time that property is read.
	''' </summary>
	Public ReadOnly Property Office_IsInstantiated As Boolean
		Get
			Return _office_IsInstantiated
		End Get
	End Property

	' Private WithEvents _office_List As DAL.Silos.Office_List.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Office_List is separate from Office and has its own lazily built instance.
	''' </summary>
	Public ReadOnly Property Office_List As DAL.Silos.Office_List.API
		Get
			If _office_List Is Nothing Then _office_List = New DAL.Silos.Office_List.API(DBConnection.AppDbCredentials)
			_office_List_IsInstantiated = True
			Return _office_List
		End Get
	End Property
	''' <summary>
	''' True once Office_List has been read.
	''' </summary>
	Public ReadOnly Property Office_List_IsInstantiated As Boolean
		Get
			Return _office_List_IsInstantiated
		End Get
	End Property

	' Private WithEvents _office_SimpleList As DAL.Silos.Office_SimpleList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Office_SimpleList is a third, independent office handler, built on first read.
	''' </summary>
	Public ReadOnly Property Office_SimpleList As DAL.Silos.Office_SimpleList.API
		Get
			If _office_SimpleList Is Nothing Then _office_SimpleList = New DAL.Silos.Office_SimpleList.API(DBConnection.AppDbCredentials)
			_office_SimpleList_IsInstantiated = True
			Return _office_SimpleList
		End Get
	End Property
	''' <summary>
	''' Checking this never builds Office_SimpleList.
	''' </summary>
	Public ReadOnly Property Office_SimpleList_IsInstantiated As Boolean
		Get
			Return _office_SimpleList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _overnight As DAL.Silos.Overnight.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Builds the Overnight handler on first read. It is unrelated to the LoginSession_Overnight
	''' instance.
	''' </summary>
	Public ReadOnly Property Overnight As DAL.Silos.Overnight.API
		Get
			If _overnight Is Nothing Then _overnight = New DAL.Silos.Overnight.API(DBConnection.AppDbCredentials)
			_overnight_IsInstantiated = True
			Return _overnight
		End Get
	End Property
	''' <summary>
	''' True after Overnight has been read.
	''' </summary>
	Public ReadOnly Property Overnight_IsInstantiated As Boolean
		Get
			Return _overnight_IsInstantiated
		End Get
	End Property

	' Private WithEvents _parentUserGroup As DAL.Silos.ParentUserGroup.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Lazily builds the ParentUserGroup handler with the app credentials.
	''' </summary>
	Public ReadOnly Property ParentUserGroup As DAL.Silos.ParentUserGroup.API
		Get
			If _parentUserGroup Is Nothing Then _parentUserGroup = New DAL.Silos.ParentUserGroup.API(DBConnection.AppDbCredentials)
			_parentUserGroup_IsInstantiated = True
			Return _parentUserGroup
		End Get
	End Property
	''' <summary>
	''' False until ParentUserGroup is read.
	''' </summary>
	Public ReadOnly Property ParentUserGroup_IsInstantiated As Boolean
		Get
			Return _parentUserGroup_IsInstantiated
		End Get
	End Property

	' Private WithEvents _paymentBasisType As DAL.Silos.PaymentBasisType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' PaymentBasisType's lookup handler is created on demand and then shared.
	''' </summary>
	Public ReadOnly Property PaymentBasisType As DAL.Silos.PaymentBasisType.API
		Get
			If _paymentBasisType Is Nothing Then _paymentBasisType = New DAL.Silos.PaymentBasisType.API(DBConnection.AppDbCredentials)
			_paymentBasisType_IsInstantiated = True
			Return _paymentBasisType
		End Get
	End Property
	''' <summary>
	''' True once PaymentBasisType has been read.
	''' </summary>
	Public ReadOnly Property PaymentBasisType_IsInstantiated As Boolean
		Get
			Return _paymentBasisType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _pensionContributionType As DAL.Silos.PensionContributionType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' PensionContributionType is a static-list handler, built once per service object.
	''' </summary>
	Public ReadOnly Property PensionContributionType As DAL.Silos.PensionContributionType.API
		Get
			If _pensionContributionType Is Nothing Then _pensionContributionType = New DAL.Silos.PensionContributionType.API(DBConnection.AppDbCredentials)
			_pensionContributionType_IsInstantiated = True
			Return _pensionContributionType
		End Get
	End Property
	''' <summary>
	''' Reading this does not create the PensionContributionType handler.
	''' </summary>
	Public ReadOnly Property PensionContributionType_IsInstantiated As Boolean
		Get
			Return _pensionContributionType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _pensionType As DAL.Silos.PensionType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Lazily creates the PensionType lookup handler.
	''' </summary>
	Public ReadOnly Property PensionType As DAL.Silos.PensionType.API
		Get
			If _pensionType Is Nothing Then _pensionType = New DAL.Silos.PensionType.API(DBConnection.AppDbCredentials)
			_pensionType_IsInstantiated = True
			Return _pensionType
		End Get
	End Property
	''' <summary>
	''' True after PensionType has been read.
	''' </summary>
	Public ReadOnly Property PensionType_IsInstantiated As Boolean
		Get
			Return _pensionType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _permissions As DAL.Silos.Permissions.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' The Permissions handler saves and deletes, and all callers of this service share the one
	''' instance.
	''' </summary>
	Public ReadOnly Property Permissions As DAL.Silos.Permissions.API
		Get
			If _permissions Is Nothing Then _permissions = New DAL.Silos.Permissions.API(DBConnection.AppDbCredentials)
			_permissions_IsInstantiated = True
			Return _permissions
		End Get
	End Property
	''' <summary>
	''' Flag for Permissions, set on every read.
	''' </summary>
	Public ReadOnly Property Permissions_IsInstantiated As Boolean
		Get
			Return _permissions_IsInstantiated
		End Get
	End Property

	' Private WithEvents _permissions_Web As DAL.Silos.Permissions_Web.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Permissions_Web has its own handler, separate from Permissions, built on first read.
	''' </summary>
	Public ReadOnly Property Permissions_Web As DAL.Silos.Permissions_Web.API
		Get
			If _permissions_Web Is Nothing Then _permissions_Web = New DAL.Silos.Permissions_Web.API(DBConnection.AppDbCredentials)
			_permissions_Web_IsInstantiated = True
			Return _permissions_Web
		End Get
	End Property
	''' <summary>
	''' True once Permissions_Web has been read.
	''' </summary>
	Public ReadOnly Property Permissions_Web_IsInstantiated As Boolean
		Get
			Return _permissions_Web_IsInstantiated
		End Get
	End Property

	' Private WithEvents _permissionType As DAL.Silos.PermissionType.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' PermissionType's lookup handler is created on demand.
	''' </summary>
	Public ReadOnly Property PermissionType As DAL.Silos.PermissionType.API
		Get
			If _permissionType Is Nothing Then _permissionType = New DAL.Silos.PermissionType.API(DBConnection.AppDbCredentials)
			_permissionType_IsInstantiated = True
			Return _permissionType
		End Get
	End Property
	''' <summary>
	''' Checking this never builds PermissionType.
	''' </summary>
	Public ReadOnly Property PermissionType_IsInstantiated As Boolean
		Get
			Return _permissionType_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project As DAL.Silos.Project.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Builds the Project handler on first read with the app credentials.
	''' </summary>
	Public ReadOnly Property Project As DAL.Silos.Project.API
		Get
			If _project Is Nothing Then _project = New DAL.Silos.Project.API(DBConnection.AppDbCredentials)
			_project_IsInstantiated = True
			Return _project
		End Get
	End Property
	''' <summary>
	''' True after Project has been read.
	''' </summary>
	Public ReadOnly Property Project_IsInstantiated As Boolean
		Get
			Return _project_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_AssignedToUID As DAL.Silos.Project_AssignedToUID.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Project_AssignedToUID saves and deletes through this single shared instance.
	''' </summary>
	Public ReadOnly Property Project_AssignedToUID As DAL.Silos.Project_AssignedToUID.API
		Get
			If _project_AssignedToUID Is Nothing Then _project_AssignedToUID = New DAL.Silos.Project_AssignedToUID.API(DBConnection.AppDbCredentials)
			_project_AssignedToUID_IsInstantiated = True
			Return _project_AssignedToUID
		End Get
	End Property
	''' <summary>
	''' False until Project_AssignedToUID is read.
	''' </summary>
	Public ReadOnly Property Project_AssignedToUID_IsInstantiated As Boolean
		Get
			Return _project_AssignedToUID_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_AtRiskList As DAL.Silos.Project_AtRiskList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Lazily creates the Project_AtRiskList handler.
	''' </summary>
	Public ReadOnly Property Project_AtRiskList As DAL.Silos.Project_AtRiskList.API
		Get
			If _project_AtRiskList Is Nothing Then _project_AtRiskList = New DAL.Silos.Project_AtRiskList.API(DBConnection.AppDbCredentials)
			_project_AtRiskList_IsInstantiated = True
			Return _project_AtRiskList
		End Get
	End Property
	''' <summary>
	''' True once Project_AtRiskList has been read.
	''' </summary>
	Public ReadOnly Property Project_AtRiskList_IsInstantiated As Boolean
		Get
			Return _project_AtRiskList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_CalcTotals As DAL.Silos.Project_CalcTotals.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Project_CalcTotals is built on first read and reused afterwards.
	''' </summary>
	Public ReadOnly Property Project_CalcTotals As DAL.Silos.Project_CalcTotals.API
		Get
			If _project_CalcTotals Is Nothing Then _project_CalcTotals = New DAL.Silos.Project_CalcTotals.API(DBConnection.AppDbCredentials)
			_project_CalcTotals_IsInstantiated = True
			Return _project_CalcTotals
		End Get
	End Property
	''' <summary>
	''' Reading this does not create Project_CalcTotals.
	''' </summary>
	Public ReadOnly Property Project_CalcTotals_IsInstantiated As Boolean
		Get
			Return _project_CalcTotals_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_ChildList As DAL.Silos.Project_ChildList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Builds the Project_ChildList handler on demand.
	''' </summary>
	Public ReadOnly Property Project_ChildList As DAL.Silos.Project_ChildList.API
		Get
			If _project_ChildList Is Nothing Then _project_ChildList = New DAL.Silos.Project_ChildList.API(DBConnection.AppDbCredentials)
			_project_ChildList_IsInstantiated = True
			Return _project_ChildList
		End Get
	End Property
	''' <summary>
	''' True after Project_ChildList has been read.
	''' </summary>
	Public ReadOnly Property Project_ChildList_IsInstantiated As Boolean
		Get
			Return _project_ChildList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_Copy As DAL.Silos.Project_Copy.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Project_Copy is created once per service object and then shared.
	''' </summary>
	Public ReadOnly Property Project_Copy As DAL.Silos.Project_Copy.API
		Get
			If _project_Copy Is Nothing Then _project_Copy = New DAL.Silos.Project_Copy.API(DBConnection.AppDbCredentials)
			_project_Copy_IsInstantiated = True
			Return _project_Copy
		End Get
	End Property
	''' <summary>
	''' Flag for Project_Copy, set on every read.
	''' </summary>
	Public ReadOnly Property Project_Copy_IsInstantiated As Boolean
		Get
			Return _project_Copy_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_CurrentSimpleList As DAL.Silos.Project_CurrentSimpleList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Project_CurrentSimpleList's lookup handler is built lazily.
	''' </summary>
	Public ReadOnly Property Project_CurrentSimpleList As DAL.Silos.Project_CurrentSimpleList.API
		Get
			If _project_CurrentSimpleList Is Nothing Then _project_CurrentSimpleList = New DAL.Silos.Project_CurrentSimpleList.API(DBConnection.AppDbCredentials)
			_project_CurrentSimpleList_IsInstantiated = True
			Return _project_CurrentSimpleList
		End Get
	End Property
	''' <summary>
	''' True once Project_CurrentSimpleList has been read.
	''' </summary>
	Public ReadOnly Property Project_CurrentSimpleList_IsInstantiated As Boolean
		Get
			Return _project_CurrentSimpleList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_DIHKPIPerformanceByProjectComplexitySummaryList As DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Builds this report handler on first read. Its constructor passes the credentials to the
	''' no-get base.
	''' </summary>
	Public ReadOnly Property Project_DIHKPIPerformanceByProjectComplexitySummaryList As DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.API
		Get
			If _project_DIHKPIPerformanceByProjectComplexitySummaryList Is Nothing Then _project_DIHKPIPerformanceByProjectComplexitySummaryList = New DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.API(DBConnection.AppDbCredentials)
			_project_DIHKPIPerformanceByProjectComplexitySummaryList_IsInstantiated = True
			Return _project_DIHKPIPerformanceByProjectComplexitySummaryList
		End Get
	End Property
	''' <summary>
	''' Checking this never builds the complexity summary handler.
	''' </summary>
	Public ReadOnly Property Project_DIHKPIPerformanceByProjectComplexitySummaryList_IsInstantiated As Boolean
		Get
			Return _project_DIHKPIPerformanceByProjectComplexitySummaryList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_DIHKPIPerformanceList As DAL.Silos.Project_DIHKPIPerformanceList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Project_DIHKPIPerformanceList is created on demand and then reused.
	''' </summary>
	Public ReadOnly Property Project_DIHKPIPerformanceList As DAL.Silos.Project_DIHKPIPerformanceList.API
		Get
			If _project_DIHKPIPerformanceList Is Nothing Then _project_DIHKPIPerformanceList = New DAL.Silos.Project_DIHKPIPerformanceList.API(DBConnection.AppDbCredentials)
			_project_DIHKPIPerformanceList_IsInstantiated = True
			Return _project_DIHKPIPerformanceList
		End Get
	End Property
	''' <summary>
	''' True after Project_DIHKPIPerformanceList has been read.
	''' </summary>
	Public ReadOnly Property Project_DIHKPIPerformanceList_IsInstantiated As Boolean
		Get
			Return _project_DIHKPIPerformanceList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_DIHKPIPerformanceSummaryList As DAL.Silos.Project_DIHKPIPerformanceSummaryList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Lazily builds the DIH summary report handler.
	''' </summary>
	Public ReadOnly Property Project_DIHKPIPerformanceSummaryList As DAL.Silos.Project_DIHKPIPerformanceSummaryList.API
		Get
			If _project_DIHKPIPerformanceSummaryList Is Nothing Then _project_DIHKPIPerformanceSummaryList = New DAL.Silos.Project_DIHKPIPerformanceSummaryList.API(DBConnection.AppDbCredentials)
			_project_DIHKPIPerformanceSummaryList_IsInstantiated = True
			Return _project_DIHKPIPerformanceSummaryList
		End Get
	End Property
	''' <summary>
	''' False until Project_DIHKPIPerformanceSummaryList is read.
	''' </summary>
	Public ReadOnly Property Project_DIHKPIPerformanceSummaryList_IsInstantiated As Boolean
		Get
			Return _project_DIHKPIPerformanceSummaryList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_DIRKPIPerformanceByTeamMemberList As DAL.Silos.Project_DIRKPIPerformanceByTeamMemberList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' The per-team-member DIR report handler is built on first read.
	''' </summary>
	Public ReadOnly Property Project_DIRKPIPerformanceByTeamMemberList As DAL.Silos.Project_DIRKPIPerformanceByTeamMemberList.API
		Get
			If _project_DIRKPIPerformanceByTeamMemberList Is Nothing Then _project_DIRKPIPerformanceByTeamMemberList = New DAL.Silos.Project_DIRKPIPerformanceByTeamMemberList.API(DBConnection.AppDbCredentials)
			_project_DIRKPIPerformanceByTeamMemberList_IsInstantiated = True
			Return _project_DIRKPIPerformanceByTeamMemberList
		End Get
	End Property
	''' <summary>
	''' True once Project_DIRKPIPerformanceByTeamMemberList has been read.
	''' </summary>
	Public ReadOnly Property Project_DIRKPIPerformanceByTeamMemberList_IsInstantiated As Boolean
		Get
			Return _project_DIRKPIPerformanceByTeamMemberList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_DIRKPIPerformanceByTeamMemberSummaryList As DAL.Silos.Project_DIRKPIPerformanceByTeamMemberSummaryList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' The team-member summary handler is a separate instance from the per-member list.
	''' </summary>
	Public ReadOnly Property Project_DIRKPIPerformanceByTeamMemberSummaryList As DAL.Silos.Project_DIRKPIPerformanceByTeamMemberSummaryList.API
		Get
			If _project_DIRKPIPerformanceByTeamMemberSummaryList Is Nothing Then _project_DIRKPIPerformanceByTeamMemberSummaryList = New DAL.Silos.Project_DIRKPIPerformanceByTeamMemberSummaryList.API(DBConnection.AppDbCredentials)
			_project_DIRKPIPerformanceByTeamMemberSummaryList_IsInstantiated = True
			Return _project_DIRKPIPerformanceByTeamMemberSummaryList
		End Get
	End Property
	''' <summary>
	''' Reading this does not create the team-member summary handler.
	''' </summary>
	Public ReadOnly Property Project_DIRKPIPerformanceByTeamMemberSummaryList_IsInstantiated As Boolean
		Get
			Return _project_DIRKPIPerformanceByTeamMemberSummaryList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_DIRKPIPerformanceList As DAL.Silos.Project_DIRKPIPerformanceList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Builds Project_DIRKPIPerformanceList on demand.
	''' </summary>
	Public ReadOnly Property Project_DIRKPIPerformanceList As DAL.Silos.Project_DIRKPIPerformanceList.API
		Get
			If _project_DIRKPIPerformanceList Is Nothing Then _project_DIRKPIPerformanceList = New DAL.Silos.Project_DIRKPIPerformanceList.API(DBConnection.AppDbCredentials)
			_project_DIRKPIPerformanceList_IsInstantiated = True
			Return _project_DIRKPIPerformanceList
		End Get
	End Property
	''' <summary>
	''' True after Project_DIRKPIPerformanceList has been read.
	''' </summary>
	Public ReadOnly Property Project_DIRKPIPerformanceList_IsInstantiated As Boolean
		Get
			Return _project_DIRKPIPerformanceList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_DIRKPIPerformanceSummaryList As DAL.Silos.Project_DIRKPIPerformanceSummaryList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' The DIR summary handler is created once and then shared.
	''' </summary>
	Public ReadOnly Property Project_DIRKPIPerformanceSummaryList As DAL.Silos.Project_DIRKPIPerformanceSummaryList.API
		Get
			If _project_DIRKPIPerformanceSummaryList Is Nothing Then _project_DIRKPIPerformanceSummaryList = New DAL.Silos.Project_DIRKPIPerformanceSummaryList.API(DBConnection.AppDbCredentials)
			_project_DIRKPIPerformanceSummaryList_IsInstantiated = True
			Return _project_DIRKPIPerformanceSummaryList
		End Get
	End Property
	''' <summary>
	''' Flag for Project_DIRKPIPerformanceSummaryList.
	''' </summary>
	Public ReadOnly Property Project_DIRKPIPerformanceSummaryList_IsInstantiated As Boolean
		Get
			Return _project_DIRKPIPerformanceSummaryList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_FileholderList As DAL.Silos.Project_FileholderList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Lazily creates the Project_FileholderList handler.
	''' </summary>
	Public ReadOnly Property Project_FileholderList As DAL.Silos.Project_FileholderList.API
		Get
			If _project_FileholderList Is Nothing Then _project_FileholderList = New DAL.Silos.Project_FileholderList.API(DBConnection.AppDbCredentials)
			_project_FileholderList_IsInstantiated = True
			Return _project_FileholderList
		End Get
	End Property
	''' <summary>
	''' True once Project_FileholderList has been read.
	''' </summary>
	Public ReadOnly Property Project_FileholderList_IsInstantiated As Boolean
		Get
			Return _project_FileholderList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_HasWorkFlowTypeChangedCount As DAL.Silos.Project_HasWorkFlowTypeChangedCount.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Project_HasWorkFlowTypeChangedCount is built on first read with the app credentials.
	''' </summary>
	Public ReadOnly Property Project_HasWorkFlowTypeChangedCount As DAL.Silos.Project_HasWorkFlowTypeChangedCount.API
		Get
			If _project_HasWorkFlowTypeChangedCount Is Nothing Then _project_HasWorkFlowTypeChangedCount = New DAL.Silos.Project_HasWorkFlowTypeChangedCount.API(DBConnection.AppDbCredentials)
			_project_HasWorkFlowTypeChangedCount_IsInstantiated = True
			Return _project_HasWorkFlowTypeChangedCount
		End Get
	End Property
	''' <summary>
	''' Checking this never builds that handler.
	''' </summary>
	Public ReadOnly Property Project_HasWorkFlowTypeChangedCount_IsInstantiated As Boolean
		Get
			Return _project_HasWorkFlowTypeChangedCount_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_List As DAL.Silos.Project_List.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Project_List is created on demand and reused for the life of the service object.
	''' </summary>
	Public ReadOnly Property Project_List As DAL.Silos.Project_List.API
		Get
			If _project_List Is Nothing Then _project_List = New DAL.Silos.Project_List.API(DBConnection.AppDbCredentials)
			_project_List_IsInstantiated = True
			Return _project_List
		End Get
	End Property
	''' <summary>
	''' True after Project_List has been read.
	''' </summary>
	Public ReadOnly Property Project_List_IsInstantiated As Boolean
		Get
			Return _project_List_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_PipelinePerformanceByTeamRoleList As DAL.Silos.Project_PipelinePerformanceByTeamRoleList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Builds the pipeline-by-team-role handler on first read.
	''' </summary>
	Public ReadOnly Property Project_PipelinePerformanceByTeamRoleList As DAL.Silos.Project_PipelinePerformanceByTeamRoleList.API
		Get
			If _project_PipelinePerformanceByTeamRoleList Is Nothing Then _project_PipelinePerformanceByTeamRoleList = New DAL.Silos.Project_PipelinePerformanceByTeamRoleList.API(DBConnection.AppDbCredentials)
			_project_PipelinePerformanceByTeamRoleList_IsInstantiated = True
			Return _project_PipelinePerformanceByTeamRoleList
		End Get
	End Property
	''' <summary>
	''' False until Project_PipelinePerformanceByTeamRoleList is read.
	''' </summary>
	Public ReadOnly Property Project_PipelinePerformanceByTeamRoleList_IsInstantiated As Boolean
		Get
			Return _project_PipelinePerformanceByTeamRoleList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_PipelinePerformanceByTeamRoleSummaryList As DAL.Silos.Project_PipelinePerformanceByTeamRoleSummaryList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' The team-role summary handler is independent of the team-role list handler.
	''' </summary>
	Public ReadOnly Property Project_PipelinePerformanceByTeamRoleSummaryList As DAL.Silos.Project_PipelinePerformanceByTeamRoleSummaryList.API
		Get
			If _project_PipelinePerformanceByTeamRoleSummaryList Is Nothing Then _project_PipelinePerformanceByTeamRoleSummaryList = New DAL.Silos.Project_PipelinePerformanceByTeamRoleSummaryList.API(DBConnection.AppDbCredentials)
			_project_PipelinePerformanceByTeamRoleSummaryList_IsInstantiated = True
			Return _project_PipelinePerformanceByTeamRoleSummaryList
		End Get
	End Property
	''' <summary>
	''' True once the team-role summary handler has been read.
	''' </summary>
	Public ReadOnly Property Project_PipelinePerformanceByTeamRoleSummaryList_IsInstantiated As Boolean
		Get
			Return _project_PipelinePerformanceByTeamRoleSummaryList_IsInstantiated
		End Get
	End Property

	' Private WithEvents _project_PipelinePerformanceList As DAL.Silos.Project_PipelinePerformanceList.API ' repeat: declared in AppDBService.vb
	''' <summary>
	''' Lazily creates Project_PipelinePerformanceList.
	''' </summary>
	Public ReadOnly Property Project_PipelinePerformanceList As DAL.Silos.Project_PipelinePerformanceList.API
		Get
			If _project_PipelinePerformanceList Is Nothing Then _project_PipelinePerformanceList = New DAL.Silos.Project_PipelinePerformanceList.API(DBConnection.AppDbCredentials)
			_project_PipelinePerformanceList_IsInstantiated = True
			Return _project_PipelinePerformanceList
		End Get
	End Property
	''' <summary>
	''' Reading this does not create Project_PipelinePerformanceList.
	''' </summary>
	Public ReadOnly Property Project_PipelinePerformanceList_IsInstantiated As Boolean
		Get
			Return _project_PipelinePerformanceList_IsInstantiated
		End Get
	End Property

	''' <summary>
	''' Returns that flag as is and creates nothing.
	''' </summary>
	Public ReadOnly Property Project_PipelinePerformanceSummaryList_IsInstantiated As Boolean

		Get
			Return _project_PipelinePerformanceSummaryList_IsInstantiated

		End Get

	End Property

#End Region

End Class
End Namespace
