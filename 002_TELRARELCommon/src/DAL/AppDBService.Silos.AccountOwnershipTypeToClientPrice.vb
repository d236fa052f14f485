' Gives AppDBService one lazily created accessor per silo API, so callers read a property such as
' Client or ChangeLog_List instead of constructing the API themselves. Each getter checks its
' backing field, builds the API with DBConnection.AppDbCredentials on the first read, stores it,
' and returns that same object on every later read of the same service instance. A companion
' _IsInstantiated property reports whether the accessor has ever been read, because each getter
' sets its flag whenever it runs. The backing fields and flags belong to the AppDBService partial
' class, so every part of the class sees the same cached objects. No accessor shown here reads
' another, so they may be read in any order.
Imports TELRAREL.Common.BusinessObjects
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.BusinessObjects.Silos

Namespace DAL
	Partial Public Class AppDBService

#Region " Instances "

		''' <summary>
		''' Returns the stored flag without touching AccountOwnershipType, so a caller can test it
		''' without creating the API as a side effect. It stays False until the AccountOwnershipType
		''' getter has run to completion at least once on this service instance.
		''' </summary>
		Public ReadOnly Property AccountOwnershipType_IsInstantiated As Boolean
			Get
				Return _accountOwnershipType_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Lazy accessor. The first read constructs the API and caches it in _accountOwnershipType,
		''' and every later read returns that cached object, so any state held inside the API is
		''' shared by all callers of this service instance. It has no setter, so callers cannot swap
		''' in another API through this property.
		''' </summary>
		Public ReadOnly Property AccountOwnershipType() As Silos.AccountOwnershipType.API
			Get
				' This Nothing test is what limits construction to one time. Without it, every
				' read would build a fresh API and drop whatever the previous one held, and the
				' flag below could no longer mean that one particular object exists.
				If (_accountOwnershipType Is Nothing)
					' The credentials are read from DBConnection.AppDbCredentials only at this
					' moment. If they change later, the cached API keeps the values it was built
					' with. A VB New expression yields an object or throws, so after this line the
					' field is never Nothing.
					_accountOwnershipType = New Silos.AccountOwnershipType.API(DBConnection.AppDbCredentials)
				End If
				' The flag is set after the Nothing check, so it is written on every read and not
				' only on the read that creates the API. If the constructor throws, execution
				' never reaches this line: the flag stays False, the field stays Nothing, and the
				' next read tries construction again.
				_accountOwnershipType_IsInstantiated = True
				' Returning the field rather than a fresh local keeps the caller and the cache
				' pointing at one object, so changes a caller makes to that API are seen by later
				' readers.
				Return _accountOwnershipType
			End Get
		End Property

		''' <summary>
		''' Works like AccountOwnershipType_IsInstantiated: reading it has no side effect, and it
		''' becomes True only through the Address getter.
		''' </summary>
		Public ReadOnly Property Address_IsInstantiated As Boolean
			Get
				Return _address_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Address, Address_Copy and Address_DeleteOrphans are three distinct silo API types, each
		''' with its own field and flag. Reading one of them never creates or flags the others.
		''' </summary>
		Public ReadOnly Property Address() As Silos.Address.API
			Get
				If (_address Is Nothing)
					_address = New Silos.Address.API(DBConnection.AppDbCredentials)
				End If
				' For example, reading Address twice constructs a single Address.API. Afterwards
				' Address_IsInstantiated is True, while Address_Copy_IsInstantiated is still False
				' until Address_Copy itself is read.
				_address_IsInstantiated = True
				Return _address
			End Get
		End Property

		Public ReadOnly Property Address_Copy_IsInstantiated As Boolean
			Get
				Return _address_Copy_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Address_Copy is cached independently of Address, and the two accessors return different
		''' API types, so they never hand back the same object.
		''' </summary>
		Public ReadOnly Property Address_Copy() As Silos.Address_Copy.API
			Get
				If (_address_Copy Is Nothing)
					_address_Copy = New Silos.Address_Copy.API(DBConnection.AppDbCredentials)
				End If
				_address_Copy_IsInstantiated = True
				Return _address_Copy
			End Get
		End Property

		Public ReadOnly Property Address_DeleteOrphans_IsInstantiated As Boolean
			Get
				Return _address_DeleteOrphans_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Address_DeleteOrphans keeps a field and flag separate from those of Address, so
		''' Address_IsInstantiated says nothing about whether this API exists.
		''' </summary>
		Public ReadOnly Property Address_DeleteOrphans() As Silos.Address_DeleteOrphans.API
			Get
				If (_address_DeleteOrphans Is Nothing)
					_address_DeleteOrphans = New Silos.Address_DeleteOrphans.API(DBConnection.AppDbCredentials)
				End If
				_address_DeleteOrphans_IsInstantiated = True
				Return _address_DeleteOrphans
			End Get
		End Property

		Public ReadOnly Property Affiliation_IsInstantiated As Boolean
			Get
				Return _affiliation_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' The same create-once, then return-cached sequence applies. Reading Affiliation many
		''' times still costs only one constructor call per service instance.
		''' </summary>
		Public ReadOnly Property Affiliation() As Silos.Affiliation.API
			Get
				If (_affiliation Is Nothing)
					_affiliation = New Silos.Affiliation.API(DBConnection.AppDbCredentials)
				End If
				_affiliation_IsInstantiated = True
				Return _affiliation
			End Get
		End Property

		Public ReadOnly Property BankAccountType_IsInstantiated As Boolean
			Get
				Return _bankAccountType_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' BankAccountType follows the same order: test the field, construct it if it is missing,
		''' set the flag, return. Keeping the flag assignment after construction means a failed
		''' constructor never leaves the flag True with an empty field.
		''' </summary>
		Public ReadOnly Property BankAccountType() As Silos.BankAccountType.API
			Get
				If (_bankAccountType Is Nothing)
					_bankAccountType = New Silos.BankAccountType.API(DBConnection.AppDbCredentials)
				End If
				_bankAccountType_IsInstantiated = True
				Return _bankAccountType
			End Get
		End Property

		Public ReadOnly Property BenefitType_IsInstantiated As Boolean
			Get
				Return _benefitType_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' BenefitType gets its own cached API. A different AppDBService instance would hold a
		''' separate BenefitType API, because the cache lives in the instance's field.
		''' </summary>
		Public ReadOnly Property BenefitType() As Silos.BenefitType.API
			Get
				If (_benefitType Is Nothing)
					_benefitType = New Silos.BenefitType.API(DBConnection.AppDbCredentials)
				End If
				_benefitType_IsInstantiated = True
				Return _benefitType
			End Get
		End Property

		Public ReadOnly Property BusinessActivity_IsInstantiated As Boolean
			Get
				Return _businessActivity_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' BusinessActivity and BusinessActivityArea are unrelated accessors here. Reading one
		''' neither constructs nor flags the other.
		''' </summary>
		Public ReadOnly Property BusinessActivity() As Silos.BusinessActivity.API
			Get
				If (_businessActivity Is Nothing)
					_businessActivity = New Silos.BusinessActivity.API(DBConnection.AppDbCredentials)
				End If
				_businessActivity_IsInstantiated = True
				Return _businessActivity
			End Get
		End Property

		Public ReadOnly Property BusinessActivityArea_IsInstantiated As Boolean
			Get
				Return _businessActivityArea_IsInstantiated
			End Get
		End Property
		Public ReadOnly Property BusinessActivityArea() As Silos.BusinessActivityArea.API
			Get
				If (_businessActivityArea Is Nothing)
					' The API constructor receives the credentials that are current on the first
					' read of BusinessActivityArea, which is not necessarily when the service
					' itself was created.
					_businessActivityArea = New Silos.BusinessActivityArea.API(DBConnection.AppDbCredentials)
				End If
				_businessActivityArea_IsInstantiated = True
				Return _businessActivityArea
			End Get
		End Property

		Public ReadOnly Property CalendarYear_IsInstantiated As Boolean
			Get
				Return _calendarYear_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CalendarYear follows the lazy pattern. Until this getter runs, _calendarYear holds
		''' Nothing and CalendarYear_IsInstantiated reports False.
		''' </summary>
		Public ReadOnly Property CalendarYear() As Silos.CalendarYear.API
			Get
				If (_calendarYear Is Nothing)
					_calendarYear = New Silos.CalendarYear.API(DBConnection.AppDbCredentials)
				End If
				_calendarYear_IsInstantiated = True
				Return _calendarYear
			End Get
		End Property

		Public ReadOnly Property CanadianTFSAType_IsInstantiated As Boolean
			Get
				Return _canadianTFSAType_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CanadianTFSAType returns one cached instance per service object. Repeated reads give
		''' reference-equal results.
		''' </summary>
		Public ReadOnly Property CanadianTFSAType() As Silos.CanadianTFSAType.API
			Get
				If (_canadianTFSAType Is Nothing)
					_canadianTFSAType = New Silos.CanadianTFSAType.API(DBConnection.AppDbCredentials)
				End If
				_canadianTFSAType_IsInstantiated = True
				Return _canadianTFSAType
			End Get
		End Property

		Public ReadOnly Property CCHClientExportLog_IsInstantiated As Boolean
			Get
				Return _cCHClientExportLog_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHClientExportLog heads a group of accessors that share a name prefix but not state.
		''' Each of the five CCHClientExportLog accessors builds and caches its own API type.
		''' </summary>
		Public ReadOnly Property CCHClientExportLog() As Silos.CCHClientExportLog.API
			Get
				If (_cCHClientExportLog Is Nothing)
					_cCHClientExportLog = New Silos.CCHClientExportLog.API(DBConnection.AppDbCredentials)
				End If
				_cCHClientExportLog_IsInstantiated = True
				Return _cCHClientExportLog
			End Get
		End Property

		Public ReadOnly Property CCHClientExportLog_EmailNotificationList_IsInstantiated As Boolean
			Get
				Return _cCHClientExportLog_EmailNotificationList_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHClientExportLog_EmailNotificationList has its own field, so reading it leaves
		''' CCHClientExportLog_IsInstantiated unchanged.
		''' </summary>
		Public ReadOnly Property CCHClientExportLog_EmailNotificationList() As Silos.CCHClientExportLog_EmailNotificationList.API
			Get
				If (_cCHClientExportLog_EmailNotificationList Is Nothing)
					_cCHClientExportLog_EmailNotificationList = New Silos.CCHClientExportLog_EmailNotificationList.API(DBConnection.AppDbCredentials)
				End If
				_cCHClientExportLog_EmailNotificationList_IsInstantiated = True
				Return _cCHClientExportLog_EmailNotificationList
			End Get
		End Property

		Public ReadOnly Property CCHClientExportLog_Failure_IsInstantiated As Boolean
			Get
				Return _cCHClientExportLog_Failure_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHClientExportLog_Failure is cached separately from the other export-log accessors. Its
		''' flag turns True only when this getter completes.
		''' </summary>
		Public ReadOnly Property CCHClientExportLog_Failure() As Silos.CCHClientExportLog_Failure.API
			Get
				If (_cCHClientExportLog_Failure Is Nothing)
					_cCHClientExportLog_Failure = New Silos.CCHClientExportLog_Failure.API(DBConnection.AppDbCredentials)
				End If
				_cCHClientExportLog_Failure_IsInstantiated = True
				Return _cCHClientExportLog_Failure
			End Get
		End Property

		Public ReadOnly Property CCHClientExportLog_NotificationEmailSent_IsInstantiated As Boolean
			Get
				Return _cCHClientExportLog_NotificationEmailSent_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHClientExportLog_NotificationEmailSent constructs its API on first use with the
		''' credentials current at that read.
		''' </summary>
		Public ReadOnly Property CCHClientExportLog_NotificationEmailSent() As Silos.CCHClientExportLog_NotificationEmailSent.API
			Get
				If (_cCHClientExportLog_NotificationEmailSent Is Nothing)
					_cCHClientExportLog_NotificationEmailSent = New Silos.CCHClientExportLog_NotificationEmailSent.API(DBConnection.AppDbCredentials)
				End If
				_cCHClientExportLog_NotificationEmailSent_IsInstantiated = True
				Return _cCHClientExportLog_NotificationEmailSent
			End Get
		End Property

		Public ReadOnly Property CCHClientExportLog_Sent_IsInstantiated As Boolean
			Get
				Return _cCHClientExportLog_Sent_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHClientExportLog_Sent is the last of the client export-log group. Reading every
		''' accessor in the group creates five independent API objects.
		''' </summary>
		Public ReadOnly Property CCHClientExportLog_Sent() As Silos.CCHClientExportLog_Sent.API
			Get
				If (_cCHClientExportLog_Sent Is Nothing)
					_cCHClientExportLog_Sent = New Silos.CCHClientExportLog_Sent.API(DBConnection.AppDbCredentials)
				End If
				_cCHClientExportLog_Sent_IsInstantiated = True
				Return _cCHClientExportLog_Sent
			End Get
		End Property

		Public ReadOnly Property CCHClientExportStatus_IsInstantiated As Boolean
			Get
				Return _cCHClientExportStatus_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHClientExportStatus is a separate accessor from CCHExportStatus, and each keeps its
		''' own cached API and flag.
		''' </summary>
		Public ReadOnly Property CCHClientExportStatus() As Silos.CCHClientExportStatus.API
			Get
				If (_cCHClientExportStatus Is Nothing)
					_cCHClientExportStatus = New Silos.CCHClientExportStatus.API(DBConnection.AppDbCredentials)
				End If
				_cCHClientExportStatus_IsInstantiated = True
				Return _cCHClientExportStatus
			End Get
		End Property

		Public ReadOnly Property CCHClientMigration_IsInstantiated As Boolean
			Get
				Return _cCHClientMigration_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHClientMigration and CCHProjectMigration are cached independently of each other.
		''' </summary>
		Public ReadOnly Property CCHClientMigration() As Silos.CCHClientMigration.API
			Get
				If (_cCHClientMigration Is Nothing)
					_cCHClientMigration = New Silos.CCHClientMigration.API(DBConnection.AppDbCredentials)
				End If
				_cCHClientMigration_IsInstantiated = True
				Return _cCHClientMigration
			End Get
		End Property

		Public ReadOnly Property CCHExportStatus_IsInstantiated As Boolean
			Get
				Return _cCHExportStatus_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHExportStatus is built lazily. Its flag can be checked through
		''' CCHExportStatus_IsInstantiated without constructing anything.
		''' </summary>
		Public ReadOnly Property CCHExportStatus() As Silos.CCHExportStatus.API
			Get
				If (_cCHExportStatus Is Nothing)
					_cCHExportStatus = New Silos.CCHExportStatus.API(DBConnection.AppDbCredentials)
				End If
				_cCHExportStatus_IsInstantiated = True
				Return _cCHExportStatus
			End Get
		End Property

		Public ReadOnly Property CCHImportStatus_IsInstantiated As Boolean
			Get
				Return _cCHImportStatus_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHImportStatus follows the same lazy pattern. A constructor failure leaves
		''' _cCHImportStatus as Nothing, so the next read retries.
		''' </summary>
		Public ReadOnly Property CCHImportStatus() As Silos.CCHImportStatus.API
			Get
				If (_cCHImportStatus Is Nothing)
					_cCHImportStatus = New Silos.CCHImportStatus.API(DBConnection.AppDbCredentials)
				End If
				_cCHImportStatus_IsInstantiated = True
				Return _cCHImportStatus
			End Get
		End Property

		Public ReadOnly Property CCHProjectMigration_IsInstantiated As Boolean
			Get
				Return _cCHProjectMigration_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHProjectMigration is constructed once on its first read and reused afterwards.
		''' </summary>
		Public ReadOnly Property CCHProjectMigration() As Silos.CCHProjectMigration.API
			Get
				If (_cCHProjectMigration Is Nothing)
					_cCHProjectMigration = New Silos.CCHProjectMigration.API(DBConnection.AppDbCredentials)
				End If
				_cCHProjectMigration_IsInstantiated = True
				Return _cCHProjectMigration
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnExportLog_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnExportLog_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHTaxReturnExportLog and its four suffixed accessors below mirror the client export-log
		''' group. Each builds a different API type, and none of them shares a field with the
		''' others.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnExportLog() As Silos.CCHTaxReturnExportLog.API
			Get
				If (_cCHTaxReturnExportLog Is Nothing)
					_cCHTaxReturnExportLog = New Silos.CCHTaxReturnExportLog.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnExportLog_IsInstantiated = True
				Return _cCHTaxReturnExportLog
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnExportLog_EmailNotificationList_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnExportLog_EmailNotificationList_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Reading CCHTaxReturnExportLog_EmailNotificationList does not set the flag of
		''' CCHClientExportLog_EmailNotificationList; the two accessors keep entirely separate
		''' caches.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnExportLog_EmailNotificationList() As Silos.CCHTaxReturnExportLog_EmailNotificationList.API
			Get
				If (_cCHTaxReturnExportLog_EmailNotificationList Is Nothing)
					_cCHTaxReturnExportLog_EmailNotificationList = New Silos.CCHTaxReturnExportLog_EmailNotificationList.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnExportLog_EmailNotificationList_IsInstantiated = True
				Return _cCHTaxReturnExportLog_EmailNotificationList
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnExportLog_Failure_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnExportLog_Failure_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHTaxReturnExportLog_Failure is cached in its own field and flagged only by this
		''' getter.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnExportLog_Failure() As Silos.CCHTaxReturnExportLog_Failure.API
			Get
				If (_cCHTaxReturnExportLog_Failure Is Nothing)
					_cCHTaxReturnExportLog_Failure = New Silos.CCHTaxReturnExportLog_Failure.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnExportLog_Failure_IsInstantiated = True
				Return _cCHTaxReturnExportLog_Failure
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnExportLog_NotificationEmailSent_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnExportLog_NotificationEmailSent_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHTaxReturnExportLog_NotificationEmailSent is created on first access and reused for
		''' the life of this service instance.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnExportLog_NotificationEmailSent() As Silos.CCHTaxReturnExportLog_NotificationEmailSent.API
			Get
				If (_cCHTaxReturnExportLog_NotificationEmailSent Is Nothing)
					_cCHTaxReturnExportLog_NotificationEmailSent = New Silos.CCHTaxReturnExportLog_NotificationEmailSent.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnExportLog_NotificationEmailSent_IsInstantiated = True
				Return _cCHTaxReturnExportLog_NotificationEmailSent
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnExportLog_Sent_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnExportLog_Sent_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHTaxReturnExportLog_Sent takes its credentials at its first read, so it may hold
		''' different values from export-log APIs that were built earlier.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnExportLog_Sent() As Silos.CCHTaxReturnExportLog_Sent.API
			Get
				If (_cCHTaxReturnExportLog_Sent Is Nothing)
					_cCHTaxReturnExportLog_Sent = New Silos.CCHTaxReturnExportLog_Sent.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnExportLog_Sent_IsInstantiated = True
				Return _cCHTaxReturnExportLog_Sent
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnField_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnField_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHTaxReturnField is lazily constructed. Its IsInstantiated property reads only the
		''' flag.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnField() As Silos.CCHTaxReturnField.API
			Get
				If (_cCHTaxReturnField Is Nothing)
					_cCHTaxReturnField = New Silos.CCHTaxReturnField.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnField_IsInstantiated = True
				Return _cCHTaxReturnField
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnImport_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnImport_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHTaxReturnImport and CCHTaxReturnImportLog are different accessors, so reading the
		''' first never instantiates the second.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnImport() As Silos.CCHTaxReturnImport.API
			Get
				If (_cCHTaxReturnImport Is Nothing)
					_cCHTaxReturnImport = New Silos.CCHTaxReturnImport.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnImport_IsInstantiated = True
				Return _cCHTaxReturnImport
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnImportLog_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnImportLog_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHTaxReturnImportLog is the base of a group of import-log accessors. Each one caches
		''' its own API type.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnImportLog() As Silos.CCHTaxReturnImportLog.API
			Get
				If (_cCHTaxReturnImportLog Is Nothing)
					_cCHTaxReturnImportLog = New Silos.CCHTaxReturnImportLog.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnImportLog_IsInstantiated = True
				Return _cCHTaxReturnImportLog
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnImportLog_Failure_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnImportLog_Failure_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHTaxReturnImportLog_Failure uses the same check, construct, flag, return order as the
		''' other accessors.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnImportLog_Failure() As Silos.CCHTaxReturnImportLog_Failure.API
			Get
				If (_cCHTaxReturnImportLog_Failure Is Nothing)
					_cCHTaxReturnImportLog_Failure = New Silos.CCHTaxReturnImportLog_Failure.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnImportLog_Failure_IsInstantiated = True
				Return _cCHTaxReturnImportLog_Failure
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnImportLog_HasTaxReturn_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnImportLog_HasTaxReturn_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHTaxReturnImportLog_HasTaxReturn is cached alone. Its flag is independent of
		''' CCHTaxReturnImportLog_IsInstantiated.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnImportLog_HasTaxReturn() As Silos.CCHTaxReturnImportLog_HasTaxReturn.API
			Get
				If (_cCHTaxReturnImportLog_HasTaxReturn Is Nothing)
					_cCHTaxReturnImportLog_HasTaxReturn = New Silos.CCHTaxReturnImportLog_HasTaxReturn.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnImportLog_HasTaxReturn_IsInstantiated = True
				Return _cCHTaxReturnImportLog_HasTaxReturn
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnImportLog_IsSuppressed_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnImportLog_IsSuppressed_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHTaxReturnImportLog_IsSuppressed and CCHTaxReturnImportLog_Suppressed are two separate
		''' accessors with separate fields and flags.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnImportLog_IsSuppressed() As Silos.CCHTaxReturnImportLog_IsSuppressed.API
			Get
				If (_cCHTaxReturnImportLog_IsSuppressed Is Nothing)
					_cCHTaxReturnImportLog_IsSuppressed = New Silos.CCHTaxReturnImportLog_IsSuppressed.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnImportLog_IsSuppressed_IsInstantiated = True
				Return _cCHTaxReturnImportLog_IsSuppressed
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnImportLog_Suppressed_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnImportLog_Suppressed_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHTaxReturnImportLog_Suppressed is built on first read and returned unchanged on later
		''' reads.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnImportLog_Suppressed() As Silos.CCHTaxReturnImportLog_Suppressed.API
			Get
				If (_cCHTaxReturnImportLog_Suppressed Is Nothing)
					_cCHTaxReturnImportLog_Suppressed = New Silos.CCHTaxReturnImportLog_Suppressed.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnImportLog_Suppressed_IsInstantiated = True
				Return _cCHTaxReturnImportLog_Suppressed
			End Get
		End Property

		Public ReadOnly Property CCHTaxReturnWorksheetSection_IsInstantiated As Boolean
			Get
				Return _cCHTaxReturnWorksheetSection_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' CCHTaxReturnWorksheetSection is constructed lazily with the current application
		''' credentials.
		''' </summary>
		Public ReadOnly Property CCHTaxReturnWorksheetSection() As Silos.CCHTaxReturnWorksheetSection.API
			Get
				If (_cCHTaxReturnWorksheetSection Is Nothing)
					_cCHTaxReturnWorksheetSection = New Silos.CCHTaxReturnWorksheetSection.API(DBConnection.AppDbCredentials)
				End If
				_cCHTaxReturnWorksheetSection_IsInstantiated = True
				Return _cCHTaxReturnWorksheetSection
			End Get
		End Property

		Public ReadOnly Property ChangeLog_IsInstantiated As Boolean
			Get
				Return _changeLog_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' ChangeLog, ChangeLog_List, ChangeLog_ReportList and ChangeLogType are four independent
		''' accessors. Reading ChangeLog leaves the other three uncreated.
		''' </summary>
		Public ReadOnly Property ChangeLog() As Silos.ChangeLog.API
			Get
				If (_changeLog Is Nothing)
					_changeLog = New Silos.ChangeLog.API(DBConnection.AppDbCredentials)
				End If
				_changeLog_IsInstantiated = True
				Return _changeLog
			End Get
		End Property

		Public ReadOnly Property ChangeLog_List_IsInstantiated As Boolean
			Get
				Return _changeLog_List_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' ChangeLog_List caches its own API. Two reads return the same object, and
		''' ChangeLog_List_IsInstantiated becomes True after the first read.
		''' </summary>
		Public ReadOnly Property ChangeLog_List() As Silos.ChangeLog_List.API
			Get
				If (_changeLog_List Is Nothing)
					_changeLog_List = New Silos.ChangeLog_List.API(DBConnection.AppDbCredentials)
				End If
				_changeLog_List_IsInstantiated = True
				Return _changeLog_List
			End Get
		End Property

		Public ReadOnly Property ChangeLog_ReportList_IsInstantiated As Boolean
			Get
				Return _changeLog_ReportList_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' ChangeLog_ReportList follows the lazy pattern. Its flag is set only after its
		''' constructor succeeds.
		''' </summary>
		Public ReadOnly Property ChangeLog_ReportList() As Silos.ChangeLog_ReportList.API
			Get
				If (_changeLog_ReportList Is Nothing)
					_changeLog_ReportList = New Silos.ChangeLog_ReportList.API(DBConnection.AppDbCredentials)
				End If
				_changeLog_ReportList_IsInstantiated = True
				Return _changeLog_ReportList
			End Get
		End Property

		Public ReadOnly Property ChangeLogType_IsInstantiated As Boolean
			Get
				Return _changeLogType_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' ChangeLogType is cached independently of ChangeLog.
		''' </summary>
		Public ReadOnly Property ChangeLogType() As Silos.ChangeLogType.API
			Get
				If (_changeLogType Is Nothing)
					_changeLogType = New Silos.ChangeLogType.API(DBConnection.AppDbCredentials)
				End If
				_changeLogType_IsInstantiated = True
				Return _changeLogType
			End Get
		End Property

		Public ReadOnly Property Client_IsInstantiated As Boolean
			Get
				Return _client_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Client and the Client_ accessors that follow are each separate API types with separate
		''' caches. Reading Client never builds Client_List, Client_Search or any other Client_
		''' accessor.
		''' </summary>
		Public ReadOnly Property Client() As Silos.Client.API
			Get
				If (_client Is Nothing)
					_client = New Silos.Client.API(DBConnection.AppDbCredentials)
				End If
				_client_IsInstantiated = True
				Return _client
			End Get
		End Property

		Public ReadOnly Property Client_CCHExport_IsInstantiated As Boolean
			Get
				Return _client_CCHExport_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Client_CCHExport is created on first read with the credentials current at that moment.
		''' </summary>
		Public ReadOnly Property Client_CCHExport() As Silos.Client_CCHExport.API
			Get
				If (_client_CCHExport Is Nothing)
					_client_CCHExport = New Silos.Client_CCHExport.API(DBConnection.AppDbCredentials)
				End If
				_client_CCHExport_IsInstantiated = True
				Return _client_CCHExport
			End Get
		End Property

		Public ReadOnly Property Client_List_IsInstantiated As Boolean
			Get
				Return _client_List_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Client_List returns one shared cached instance for this service object.
		''' </summary>
		Public ReadOnly Property Client_List() As Silos.Client_List.API
			Get
				If (_client_List Is Nothing)
					_client_List = New Silos.Client_List.API(DBConnection.AppDbCredentials)
				End If
				_client_List_IsInstantiated = True
				Return _client_List
			End Get
		End Property

		Public ReadOnly Property Client_ProjectEfficienyList_IsInstantiated As Boolean
			Get
				Return _client_ProjectEfficienyList_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' The name Client_ProjectEfficienyList is used exactly as declared on the property, its
		''' field, its flag and its API type, so all four must be renamed together or the pieces
		''' will no longer match.
		''' </summary>
		Public ReadOnly Property Client_ProjectEfficienyList() As Silos.Client_ProjectEfficienyList.API
			Get
				If (_client_ProjectEfficienyList Is Nothing)
					_client_ProjectEfficienyList = New Silos.Client_ProjectEfficienyList.API(DBConnection.AppDbCredentials)
				End If
				_client_ProjectEfficienyList_IsInstantiated = True
				Return _client_ProjectEfficienyList
			End Get
		End Property

		Public ReadOnly Property Client_ReadyToSendToCCH_IsInstantiated As Boolean
			Get
				Return _client_ReadyToSendToCCH_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Client_ReadyToSendToCCH is built lazily, and its flag stays False until this getter
		''' completes.
		''' </summary>
		Public ReadOnly Property Client_ReadyToSendToCCH() As Silos.Client_ReadyToSendToCCH.API
			Get
				If (_client_ReadyToSendToCCH Is Nothing)
					_client_ReadyToSendToCCH = New Silos.Client_ReadyToSendToCCH.API(DBConnection.AppDbCredentials)
				End If
				_client_ReadyToSendToCCH_IsInstantiated = True
				Return _client_ReadyToSendToCCH
			End Get
		End Property

		Public ReadOnly Property Client_Search_IsInstantiated As Boolean
			Get
				Return _client_Search_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Client_Search caches its API, so later reads reuse the object built by the first read.
		''' </summary>
		Public ReadOnly Property Client_Search() As Silos.Client_Search.API
			Get
				If (_client_Search Is Nothing)
					_client_Search = New Silos.Client_Search.API(DBConnection.AppDbCredentials)
				End If
				_client_Search_IsInstantiated = True
				Return _client_Search
			End Get
		End Property

		Public ReadOnly Property Client_TaxReturnReminderList_IsInstantiated As Boolean
			Get
				Return _client_TaxReturnReminderList_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Client_TaxReturnReminderList and Client_TaxReturnReminderSentDateTime keep separate
		''' caches and flags.
		''' </summary>
		Public ReadOnly Property Client_TaxReturnReminderList() As Silos.Client_TaxReturnReminderList.API
			Get
				If (_client_TaxReturnReminderList Is Nothing)
					_client_TaxReturnReminderList = New Silos.Client_TaxReturnReminderList.API(DBConnection.AppDbCredentials)
				End If
				_client_TaxReturnReminderList_IsInstantiated = True
				Return _client_TaxReturnReminderList
			End Get
		End Property

		Public ReadOnly Property Client_TaxReturnReminderSentDateTime_IsInstantiated As Boolean
			Get
				Return _client_TaxReturnReminderSentDateTime_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Client_TaxReturnReminderSentDateTime is constructed once per service instance, on its
		''' first read.
		''' </summary>
		Public ReadOnly Property Client_TaxReturnReminderSentDateTime() As Silos.Client_TaxReturnReminderSentDateTime.API
			Get
				If (_client_TaxReturnReminderSentDateTime Is Nothing)
					_client_TaxReturnReminderSentDateTime = New Silos.Client_TaxReturnReminderSentDateTime.API(DBConnection.AppDbCredentials)
				End If
				_client_TaxReturnReminderSentDateTime_IsInstantiated = True
				Return _client_TaxReturnReminderSentDateTime
			End Get
		End Property

		Public ReadOnly Property Client_TeamMember_IsInstantiated As Boolean
			Get
				Return _client_TeamMember_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Client_TeamMember and Client_TeamMemberList are distinct API types, each lazily created
		''' on its own.
		''' </summary>
		Public ReadOnly Property Client_TeamMember() As Silos.Client_TeamMember.API
			Get
				If (_client_TeamMember Is Nothing)
					_client_TeamMember = New Silos.Client_TeamMember.API(DBConnection.AppDbCredentials)
				End If
				_client_TeamMember_IsInstantiated = True
				Return _client_TeamMember
			End Get
		End Property

		Public ReadOnly Property Client_TeamMemberList_IsInstantiated As Boolean
			Get
				Return _client_TeamMemberList_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Client_TeamMemberList sets its flag on every read, not only on the read that creates the
		''' API.
		''' </summary>
		Public ReadOnly Property Client_TeamMemberList() As Silos.Client_TeamMemberList.API
			Get
				If (_client_TeamMemberList Is Nothing)
					_client_TeamMemberList = New Silos.Client_TeamMemberList.API(DBConnection.AppDbCredentials)
				End If
				_client_TeamMemberList_IsInstantiated = True
				Return _client_TeamMemberList
			End Get
		End Property

		Public ReadOnly Property Client_UpdateName_IsInstantiated As Boolean
			Get
				Return _client_UpdateName_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Client_UpdateName is cached after its first successful construction. A failed
		''' construction leaves both its field and its flag unset.
		''' </summary>
		Public ReadOnly Property Client_UpdateName() As Silos.Client_UpdateName.API
			Get
				If (_client_UpdateName Is Nothing)
					_client_UpdateName = New Silos.Client_UpdateName.API(DBConnection.AppDbCredentials)
				End If
				_client_UpdateName_IsInstantiated = True
				Return _client_UpdateName
			End Get
		End Property

		Public ReadOnly Property Client_WebSignUp_IsInstantiated As Boolean
			Get
				Return _client_WebSignUp_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' Client_WebSignUp is built lazily with the current application credentials.
		''' </summary>
		Public ReadOnly Property Client_WebSignUp() As Silos.Client_WebSignUp.API
			Get
				If (_client_WebSignUp Is Nothing)
					_client_WebSignUp = New Silos.Client_WebSignUp.API(DBConnection.AppDbCredentials)
				End If
				_client_WebSignUp_IsInstantiated = True
				Return _client_WebSignUp
			End Get
		End Property

		Public ReadOnly Property ClientExtensionType_IsInstantiated As Boolean
			Get
				Return _clientExtensionType_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' ClientExtensionType, ClientExtensionType_ByProjectID and ClientExtensionType_List are
		''' three independent cached accessors.
		''' </summary>
		Public ReadOnly Property ClientExtensionType() As Silos.ClientExtensionType.API
			Get
				If (_clientExtensionType Is Nothing)
					_clientExtensionType = New Silos.ClientExtensionType.API(DBConnection.AppDbCredentials)
				End If
				_clientExtensionType_IsInstantiated = True
				Return _clientExtensionType
			End Get
		End Property

		Public ReadOnly Property ClientExtensionType_ByProjectID_IsInstantiated As Boolean
			Get
				Return _clientExtensionType_ByProjectID_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' ClientExtensionType_ByProjectID is created on first access and then reused.
		''' </summary>
		Public ReadOnly Property ClientExtensionType_ByProjectID() As Silos.ClientExtensionType_ByProjectID.API
			Get
				If (_clientExtensionType_ByProjectID Is Nothing)
					_clientExtensionType_ByProjectID = New Silos.ClientExtensionType_ByProjectID.API(DBConnection.AppDbCredentials)
				End If
				_clientExtensionType_ByProjectID_IsInstantiated = True
				Return _clientExtensionType_ByProjectID
			End Get
		End Property

		Public ReadOnly Property ClientExtensionType_List_IsInstantiated As Boolean
			Get
				Return _clientExtensionType_List_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' ClientExtensionType_List caches its own API object, separate from ClientExtensionType.
		''' </summary>
		Public ReadOnly Property ClientExtensionType_List() As Silos.ClientExtensionType_List.API
			Get
				If (_clientExtensionType_List Is Nothing)
					_clientExtensionType_List = New Silos.ClientExtensionType_List.API(DBConnection.AppDbCredentials)
				End If
				_clientExtensionType_List_IsInstantiated = True
				Return _clientExtensionType_List
			End Get
		End Property

		Public ReadOnly Property ClientPrice_IsInstantiated As Boolean
			Get
				Return _clientPrice_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' ClientPrice and ClientPrice_Insert keep separate caches, so reading one does not set the
		''' other's flag.
		''' </summary>
		Public ReadOnly Property ClientPrice() As Silos.ClientPrice.API
			Get
				If (_clientPrice Is Nothing)
					_clientPrice = New Silos.ClientPrice.API(DBConnection.AppDbCredentials)
				End If
				_clientPrice_IsInstantiated = True
				Return _clientPrice
			End Get
		End Property

		Public ReadOnly Property ClientPrice_Insert_IsInstantiated As Boolean
			Get
				Return _clientPrice_Insert_IsInstantiated
			End Get
		End Property
		''' <summary>
		''' ClientPrice_Insert is constructed on first read and reused for this service instance.
		''' </summary>
		Public ReadOnly Property ClientPrice_Insert() As Silos.ClientPrice_Insert.API
			Get
				If (_clientPrice_Insert Is Nothing)
					_clientPrice_Insert = New Silos.ClientPrice_Insert.API(DBConnection.AppDbCredentials)
				End If
				_clientPrice_Insert_IsInstantiated = True
				Return _clientPrice_Insert
			End Get
		End Property

		''' <summary>
		''' Returns the _clientPrice_List_IsInstantiated field as it stands; reading it creates no
		''' API.
		''' </summary>
		Public ReadOnly Property ClientPrice_List_IsInstantiated As Boolean
			Get
				Return _clientPrice_List_IsInstantiated
			End Get
		End Property

#End Region

	End Class
End Namespace
