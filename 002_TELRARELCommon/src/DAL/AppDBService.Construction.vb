Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports Newtonsoft.Json
Imports System.Text
Imports TELRAREL.Common.DAL.Framework.DataHelper

Namespace DAL
Partial Public Class AppDBService
    ''' <summary>
    ''' AppDBService is declared Partial, so its members may be spread over several source files,
    ''' and the Private flags below can be reached from every part of the class. In Visual Basic the
    ''' field initializers further down (the new Connection and the empty StringBuilder) run after
    ''' the implicit base constructor call and before this body, even though they appear later in
    ''' the source.
    ''' </summary>
    Public Sub New()
    
        ' The namespace is read once, here, and stored on the instance. If RENNONOR.AppNamespace later
        ' yields something different, this instance keeps the earlier value until APPNAMESPACE is
        ' assigned again. If reading it throws, New fails and the caller gets no instance.
        APPNAMESPACE = RENNONOR.AppNamespace
    End Sub
    ''' <summary>
    ''' Every AppDBService gets its own Connection object, created as the instance is built, so two
    ''' instances never share one through this initializer. The field is Public and not ReadOnly, so
    ''' any holder of the instance can replace it. Code that kept the earlier reference goes on
    ''' using the earlier object.
    ''' </summary>
    Public DBConnection As New Connection
    ''' <summary>
    ''' The builder starts empty; the "" argument gives the same content as a parameterless
    ''' StringBuilder. Appended text stays until something clears or replaces the builder, so
    ''' messages from successive operations on one instance pile up in the order they were added.
    ''' StringBuilder does no locking of its own, so appends from several threads to the same
    ''' instance need outside synchronization.
    ''' </summary>
    Public InfoMessage As New StringBuilder("")

    ''' <summary>
    ''' This field has no initializer, so it holds Nothing until the constructor body assigns it. A
    ''' field initializer that read it would therefore see Nothing rather than the namespace. It is
    ''' Public and writable, so the value seen later is whatever was last assigned, not necessarily
    ''' the one read at construction.
    ''' </summary>
    Public APPNAMESPACE As String

    ''' <summary>
    ''' These are instance fields, not Shared, so every new AppDBService starts with all of them
    ''' False. A flag set on one instance has no effect on any other. They are Private, so only code
    ''' inside this class, in any of its partial parts, can change them. The explicit "= False"
    ''' matches the Boolean default, so dropping it would not change behavior. Reads and writes are
    ''' plain field access with no synchronization in this class. Two threads using one instance can
    ''' therefore both observe False before either sets True.
    ''' </summary>
#If False Then ' repeat: these flags are declared in AppDBService.vb
    ''' <summary>
    ''' The preprocessor drops everything between #If False and #End If before compiling, including
    ''' the doc comments inside the block. Adding, renaming or deleting a flag here therefore
    ''' changes nothing in the built class, and a flag that another member of AppDBService reads
    ''' must be declared outside this block for that member to compile.
    ''' </summary>
    Private _accountOwnershipType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Every name follows one pattern: a leading underscore, then the item name with only its very
    ''' first letter lowercased, then _IsInstantiated. Later capitals stay as written, so a variant
    ''' such as _address_DeleteOrphans keeps its capital D after the joining underscore.
    ''' </summary>
    Private _address_IsInstantiated As Boolean = False
    Private _address_Copy_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Variants of one item sort by the text after their joining underscore, so Copy comes before
    ''' DeleteOrphans here because C precedes D.
    ''' </summary>
    Private _address_DeleteOrphans_IsInstantiated As Boolean = False
    Private _affiliation_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The list is sorted with letter case ignored. _bankAccountType follows _affiliation simply
    ''' because b follows a, whatever the capitals inside either name.
    ''' </summary>
    Private _bankAccountType_IsInstantiated As Boolean = False
    Private _benefitType_IsInstantiated As Boolean = False
    Private _businessActivity_IsInstantiated As Boolean = False
    Private _businessActivityArea_IsInstantiated As Boolean = False
    Private _calendarYear_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Only the first character was lowercased, so inner runs of capitals survive, as in the TFSA
    ''' part of this name. The sort still treats them as lowercase letters when placing the line.
    ''' </summary>
    Private _canadianTFSAType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The name starts with "cCH" because only its first letter was lowered. Since case is ignored
    ''' when sorting, it compares as "cch" and lands after _canadianTFSAType, where "ca" precedes
    ''' "cc".
    ''' </summary>
    Private _cCHClientExportLog_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The client export log has four suffixed flags: EmailNotificationList, Failure,
    ''' NotificationEmailSent and Sent. They are listed alphabetically by suffix rather than in any
    ''' processing order the names might suggest.
    ''' </summary>
    Private _cCHClientExportLog_EmailNotificationList_IsInstantiated As Boolean = False
    Private _cCHClientExportLog_Failure_IsInstantiated As Boolean = False
    Private _cCHClientExportLog_NotificationEmailSent_IsInstantiated As Boolean = False
    Private _cCHClientExportLog_Sent_IsInstantiated As Boolean = False
    Private _cCHClientExportStatus_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _cCHClientMigration sorts after every _cCHClientExport name because "Migration" compares
    ''' after "Export" at the first differing letter, m against e.
    ''' </summary>
    Private _cCHClientMigration_IsInstantiated As Boolean = False
    Private _cCHExportStatus_IsInstantiated As Boolean = False
    Private _cCHImportStatus_IsInstantiated As Boolean = False
    Private _cCHProjectMigration_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The tax return export log repeats the client export log's four suffixes one for one. The two
    ''' families are written out separately, so a new suffix added to one family has to be added to
    ''' the other by hand if both should have it.
    ''' </summary>
    Private _cCHTaxReturnExportLog_IsInstantiated As Boolean = False
    Private _cCHTaxReturnExportLog_EmailNotificationList_IsInstantiated As Boolean = False
    Private _cCHTaxReturnExportLog_Failure_IsInstantiated As Boolean = False
    Private _cCHTaxReturnExportLog_NotificationEmailSent_IsInstantiated As Boolean = False
    Private _cCHTaxReturnExportLog_Sent_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _cCHTaxReturnField and _cCHTaxReturnImport are single flags placed between the export and
    ''' import-log families purely by spelling: "Exp" before "Fie" before "Imp".
    ''' </summary>
    Private _cCHTaxReturnField_IsInstantiated As Boolean = False
    Private _cCHTaxReturnImport_IsInstantiated As Boolean = False
    Private _cCHTaxReturnImportLog_IsInstantiated As Boolean = False
    Private _cCHTaxReturnImportLog_Failure_IsInstantiated As Boolean = False
    Private _cCHTaxReturnImportLog_HasTaxReturn_IsInstantiated As Boolean = False
    ''' <summary>
    ''' IsSuppressed and Suppressed are two differently named suffixes on the same import log, each
    ''' with its own line. Searching for one will not find the other, since "IsSuppressed" does not
    ''' end the same way in the sort.
    ''' </summary>
    Private _cCHTaxReturnImportLog_IsSuppressed_IsInstantiated As Boolean = False
    Private _cCHTaxReturnImportLog_Suppressed_IsInstantiated As Boolean = False
    Private _cCHTaxReturnWorksheetSection_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _changeLog has two suffixed flags, List and ReportList. _changeLogType follows them because
    ''' the underscore sorts before any letter, so "_changeLog_" ranks ahead of "_changeLogT".
    ''' </summary>
    Private _changeLog_IsInstantiated As Boolean = False
    Private _changeLog_List_IsInstantiated As Boolean = False
    Private _changeLog_ReportList_IsInstantiated As Boolean = False
    Private _changeLogType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Each suffix variant has its own independent flag, for example _client_List, _client_Search
    ''' and _client_TeamMember. Setting the base _client flag says nothing about any variant, and
    ''' the reverse holds too.
    ''' </summary>
    Private _client_IsInstantiated As Boolean = False
    ''' <summary>
    ''' After the joining underscore the suffix keeps its capitals, so this name holds "CCHExport"
    ''' where the item-level names above start "cCH". With case ignored, both spellings sort the
    ''' same.
    ''' </summary>
    Private _client_CCHExport_IsInstantiated As Boolean = False
    Private _client_List_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The suffix is used exactly as spelled. A search for this flag must use the name character
    ''' for character, because the compiler matches identifiers by their letters, although it
    ''' ignores case.
    ''' </summary>
    Private _client_ProjectEfficienyList_IsInstantiated As Boolean = False
    Private _client_ReadyToSendToCCH_IsInstantiated As Boolean = False
    Private _client_Search_IsInstantiated As Boolean = False
    Private _client_TaxReturnReminderList_IsInstantiated As Boolean = False
    Private _client_TaxReturnReminderSentDateTime_IsInstantiated As Boolean = False
    Private _client_TeamMember_IsInstantiated As Boolean = False
    Private _client_TeamMemberList_IsInstantiated As Boolean = False
    Private _client_UpdateName_IsInstantiated As Boolean = False
    Private _client_WebSignUp_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _clientExtensionType comes only after all eleven _client_ variants. The underscore ranks
    ''' below letters, so "_client_WebSignUp" sorts before "_clientE...".
    ''' </summary>
    Private _clientExtensionType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' This variant's suffix, ByProjectID, follows the same joining-underscore rule. It sorts
    ''' before List because "B" precedes "L".
    ''' </summary>
    Private _clientExtensionType_ByProjectID_IsInstantiated As Boolean = False
    Private _clientExtensionType_List_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _clientPrice has three suffixed flags: Insert, List and PrevYear. They sit after
    ''' _clientExtensionType_List because "clientP" sorts after "clientE".
    ''' </summary>
    Private _clientPrice_IsInstantiated As Boolean = False
    Private _clientPrice_Insert_IsInstantiated As Boolean = False
    Private _clientPrice_List_IsInstantiated As Boolean = False
    Private _clientPrice_PrevYear_IsInstantiated As Boolean = False
    Private _clientStatus_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _companyFamilyPercent and _compensationType are adjacent single flags. They differ first at
    ''' the fifth letter, a against e, which fixes their order.
    ''' </summary>
    Private _companyFamilyPercent_IsInstantiated As Boolean = False
    Private _compensationType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _config has the longest run of variants near the top of the list. Several of its suffixes
    ''' begin with "Is", and those sort among the others by the full suffix text, with no grouping
    ''' of their own.
    ''' </summary>
    Private _config_IsInstantiated As Boolean = False
    Private _config_AzureLevelElevatedDateTime_IsInstantiated As Boolean = False
    Private _config_CCHLoginFailure_IsInstantiated As Boolean = False
    Private _config_ClearSecurityRefresh_IsInstantiated As Boolean = False
    Private _config_Deployment_IsInstantiated As Boolean = False
    Private _config_EngagementLetter_IsInstantiated As Boolean = False
    Private _config_HelpTextUpdate_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Within the "Is" suffixes the order runs IsDataSubmission, IsEngagement, IsSecurity,
    ''' IsTaxReturn and IsWebsite, decided by the letter after "Is". Non-"Is" suffixes such as
    ''' HelpTextUpdate and MainStatus fall on either side by their own first letters.
    ''' </summary>
    Private _config_IsDataSubmissionReportRequired_IsInstantiated As Boolean = False
    Private _config_IsEngagementLetterTermsEmailRequired_IsInstantiated As Boolean = False
    Private _config_IsSecurityRefresh_IsInstantiated As Boolean = False
    Private _config_IsTaxReturnConfirmNotification_IsInstantiated As Boolean = False
    Private _config_IsTaxReturnConsentEmailRequired_IsInstantiated As Boolean = False
    Private _config_IsWebsiteActionNotification_IsInstantiated As Boolean = False
    ''' <summary>
    ''' MainStatus precedes MaskData because "Mai" sorts before "Mas". The next suffix,
    ''' ReSetIsDeploymentInProgress, jumps to R, since no config suffix here starts with N, O, P or
    ''' Q.
    ''' </summary>
    Private _config_MainStatus_IsInstantiated As Boolean = False
    Private _config_MaskData_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The Set and ReSet flags for the deployment-in-progress item are separate fields, so each one
    ''' starts False and changes independently of the other.
    ''' </summary>
    Private _config_ReSetIsDeploymentInProgress_IsInstantiated As Boolean = False
    ''' <summary>
    ''' With case ignored, ReSet compares as "reset" and Set as "set", so ReSet sorts first.
    ''' SMSAlertRecipientList follows Set because "se" precedes "sm".
    ''' </summary>
    Private _config_SetIsDeploymentInProgress_IsInstantiated As Boolean = False
    Private _config_SMSAlertRecipientList_IsInstantiated As Boolean = False
    Private _config_UpdateScript_IsInstantiated As Boolean = False
    Private _config_WebCaptionUpdate_IsInstantiated As Boolean = False
    Private _config_WebStatus_IsInstantiated As Boolean = False
    ''' <summary>
    ''' From here to _dBChangeLogKey most flags are single items with no suffixed variants. The
    ''' exceptions on the next lines are _country_PhoneCode and _currencySeries, which has its own
    ''' item name rather than a suffix.
    ''' </summary>
    Private _costCentre_IsInstantiated As Boolean = False
    Private _country_IsInstantiated As Boolean = False
    Private _country_PhoneCode_IsInstantiated As Boolean = False
    Private _currency_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _currencySeries is a separate item name, not a variant of _currency. It follows _currency
    ''' because "_currency_" puts the underscore before S.
    ''' </summary>
    Private _currencySeries_IsInstantiated As Boolean = False
    Private _currentVersion_IsInstantiated As Boolean = False
    Private _databaseBackup_IsInstantiated As Boolean = False
    Private _dayOfWeek_IsInstantiated As Boolean = False
    ''' <summary>
    ''' "dB" keeps its capital B, but case-blind sorting reads it as "db". That places it after
    ''' _dayOfWeek, where "da" precedes "db".
    ''' </summary>
    Private _dBChangeLogKey_IsInstantiated As Boolean = False
    Private _dBFragmentField_IsInstantiated As Boolean = False
    Private _dBMenuSection_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _dBProcData is a single flag with no variants. Its position follows from "dBP" sorting after
    ''' "dBM" and before "dBS".
    ''' </summary>
    Private _dBProcData_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The schedule names show the underscore rule three ways. _dBSchedule_Immediate precedes
    ''' _dBScheduleJob, the last _dBScheduleJob_ variant precedes _dBScheduleJobTable, and
    ''' _dBScheduler comes after that because "j" precedes "r" at the first difference.
    ''' </summary>
    Private _dBSchedule_IsInstantiated As Boolean = False
    Private _dBSchedule_Cancel_IsInstantiated As Boolean = False
    Private _dBSchedule_Immediate_IsInstantiated As Boolean = False
    Private _dBScheduleJob_IsInstantiated As Boolean = False
    Private _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated As Boolean = False
    Private _dBScheduleJob_IsBlackOutTime_IsInstantiated As Boolean = False
    Private _dBScheduleJob_Reset_IsInstantiated As Boolean = False
    Private _dBScheduleJob_TaskList_IsInstantiated As Boolean = False
    Private _dBScheduleJobTable_IsInstantiated As Boolean = False
    Private _dBScheduler_IsInstantiated As Boolean = False
    Private _dBScheduler_List_IsInstantiated As Boolean = False
    Private _dBScreen_IsInstantiated As Boolean = False
    Private _dBScreenControl_IsInstantiated As Boolean = False
    Private _dBSecurityGroup_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _dBUser has more suffixed flags than any other item before the tax families. Its variants
    ''' run through to WebEmailVerify, and only then do the longer item names such as
    ''' _dBUserPassword begin.
    ''' </summary>
    Private _dBUser_IsInstantiated As Boolean = False
    Private _dBUser_AdminPasswordResetRequest_IsInstantiated As Boolean = False
    Private _dBUser_BlockSQLAccess_IsInstantiated As Boolean = False
    Private _dBUser_ByUserName_IsInstantiated As Boolean = False
    Private _dBUser_CheckPassword_IsInstantiated As Boolean = False
    Private _dBUser_ClearPasswordReset_IsInstantiated As Boolean = False
    Private _dBUser_DALSecurity_IsInstantiated As Boolean = False
    Private _dBUser_DeleteIsNotVerified_IsInstantiated As Boolean = False
    ''' <summary>
    ''' When one suffix is the start of another, the shorter sorts first: ForcedLogOut precedes
    ''' ForcedLogOutDateTime.
    ''' </summary>
    Private _dBUser_ForcedLogOut_IsInstantiated As Boolean = False
    Private _dBUser_ForcedLogOutDateTime_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Internal precedes IsAllPasswordResetEmailPending because "int" sorts before "isa". The three
    ''' "Is...Pending" suffixes then order by their next letters: a, t and v.
    ''' </summary>
    Private _dBUser_Internal_IsInstantiated As Boolean = False
    Private _dBUser_IsAllPasswordResetEmailPending_IsInstantiated As Boolean = False
    Private _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated As Boolean = False
    Private _dBUser_IsVerifyEmailPending_IsInstantiated As Boolean = False
    Private _dBUser_List_IsInstantiated As Boolean = False
    Private _dBUser_Options_IsInstantiated As Boolean = False
    Private _dBUser_PasswordResetEmailSent_IsInstantiated As Boolean = False
    Private _dBUser_PasswordResetRequest_IsInstantiated As Boolean = False
    Private _dBUser_PasswordResetRequestAll_IsInstantiated As Boolean = False
    Private _dBUser_Search_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Because case is ignored, "Sql" and "SQL" compare equal. SqlLoginAgentPassword therefore
    ''' precedes SQLServerList on the letter after them, l against s, and both follow SimpleList
    ''' because "si" precedes "sq".
    ''' </summary>
    Private _dBUser_SimpleList_IsInstantiated As Boolean = False
    Private _dBUser_SqlLoginAgentPassword_IsInstantiated As Boolean = False
    Private _dBUser_SQLServerList_IsInstantiated As Boolean = False
    Private _dBUser_TeamMember_IsInstantiated As Boolean = False
    Private _dBUser_TeamMemberList_IsInstantiated As Boolean = False
    Private _dBUser_TeamRole_IsInstantiated As Boolean = False
    Private _dBUser_TwoFactorAccessCode_IsInstantiated As Boolean = False
    Private _dBUser_TwoFactorAccessCodeRequest_IsInstantiated As Boolean = False
    Private _dBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated As Boolean = False
    Private _dBUser_TwoFactorAuthenticatorRequest_IsInstantiated As Boolean = False
    Private _dBUser_ValidateCode_IsInstantiated As Boolean = False
    Private _dBUser_Verified_IsInstantiated As Boolean = False
    Private _dBUser_VerifyEmailSent_IsInstantiated As Boolean = False
    Private _dBUser_VerifyRequest_IsInstantiated As Boolean = False
    Private _dBUser_WebEmailVerify_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _dBUserPassword starts a run of longer item names, each sorted after every _dBUser_ variant.
    ''' The underscore ranks below the P of Password.
    ''' </summary>
    Private _dBUserPassword_IsInstantiated As Boolean = False
    Private _dBUserPassword_IsCurrent_IsInstantiated As Boolean = False
    Private _dBUserPermission_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _dBUserRole has two suffixed flags, InvalidSQLRole and MissingSQLRole. _dBUserRoleSecurity
    ''' follows with four of its own: IsFullAccess, List and Refresh.
    ''' </summary>
    Private _dBUserRole_IsInstantiated As Boolean = False
    Private _dBUserRole_InvalidSQLRole_IsInstantiated As Boolean = False
    Private _dBUserRole_MissingSQLRole_IsInstantiated As Boolean = False
    Private _dBUserRoleSecurity_IsInstantiated As Boolean = False
    Private _dBUserRoleSecurity_IsFullAccess_IsInstantiated As Boolean = False
    Private _dBUserRoleSecurity_List_IsInstantiated As Boolean = False
    Private _dBUserRoleSecurity_Refresh_IsInstantiated As Boolean = False
    Private _dBUserTeamRole_IsInstantiated As Boolean = False
    Private _dBWebCacheExpiry_IsInstantiated As Boolean = False
    Private _dropAllFunctions_IsInstantiated As Boolean = False
    Private _employerType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _engagementLetter has ten suffixed flags from Accepted to TermsSent, and
    ''' _engagementLetterStatus follows them all. A new status-related suffix goes inside the
    ''' _engagementLetter_ run, not next to _engagementLetterStatus.
    ''' </summary>
    Private _engagementLetter_IsInstantiated As Boolean = False
    Private _engagementLetter_Accepted_IsInstantiated As Boolean = False
    Private _engagementLetter_Declined_IsInstantiated As Boolean = False
    Private _engagementLetter_IsTermsEmailRequired_IsInstantiated As Boolean = False
    Private _engagementLetter_List_IsInstantiated As Boolean = False
    Private _engagementLetter_NotRequired_IsInstantiated As Boolean = False
    Private _engagementLetter_ReadyToSend_IsInstantiated As Boolean = False
    Private _engagementLetter_Sent_IsInstantiated As Boolean = False
    Private _engagementLetter_SimpleList_IsInstantiated As Boolean = False
    Private _engagementLetter_TermsSent_IsInstantiated As Boolean = False
    Private _engagementLetterStatus_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _errorLog's suffixes include two SQL-timeout names, SQLTimeoutAlertText and SQLTimeoutList.
    ''' Their order is settled only at the letter after "SQLTimeout", a against l.
    ''' </summary>
    Private _errorLog_IsInstantiated As Boolean = False
    Private _errorLog_Overnight_IsInstantiated As Boolean = False
    Private _errorLog_Retry_IsInstantiated As Boolean = False
    Private _errorLog_SQLTimeoutAlertText_IsInstantiated As Boolean = False
    Private _errorLog_SQLTimeoutList_IsInstantiated As Boolean = False
    Private _errorType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _eventLog has its own run of suffixes, and _eventStatus follows it. Three suffixes start
    ''' with CCH and sort by what follows: ClientExport, TaxReturnExport and TaxReturnImport.
    ''' </summary>
    Private _eventLog_IsInstantiated As Boolean = False
    Private _eventLog_AutoComplete_IsInstantiated As Boolean = False
    Private _eventLog_CCHClientExport_IsInstantiated As Boolean = False
    Private _eventLog_CCHTaxReturnExport_IsInstantiated As Boolean = False
    Private _eventLog_CCHTaxReturnImport_IsInstantiated As Boolean = False
    Private _eventLog_Complete_IsInstantiated As Boolean = False
    Private _eventLog_DeploymentList_IsInstantiated As Boolean = False
    Private _eventLog_InProgressList_IsInstantiated As Boolean = False
    Private _eventLog_List_IsInstantiated As Boolean = False
    Private _eventLog_Notes_IsInstantiated As Boolean = False
    Private _eventLog_Overnight_IsInstantiated As Boolean = False
    Private _eventStatus_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _exchangeRate and _exchangeRateDate carry the same four suffixes: Commit, Import,
    ''' InvalidImport and ValidImport. The two import items below share Delete, DeleteInvalid and
    ''' Validate. These parallel sets are written line by line for each item.
    ''' </summary>
    Private _exchangeRate_IsInstantiated As Boolean = False
    Private _exchangeRate_Commit_IsInstantiated As Boolean = False
    Private _exchangeRate_Import_IsInstantiated As Boolean = False
    Private _exchangeRate_InvalidImport_IsInstantiated As Boolean = False
    Private _exchangeRate_ValidImport_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _exchangeRateDate follows the last _exchangeRate_ suffix because the underscore ranks before
    ''' D. Its own suffixes are followed by _exchangeRateDateImport for the same reason.
    ''' </summary>
    Private _exchangeRateDate_IsInstantiated As Boolean = False
    Private _exchangeRateDate_Commit_IsInstantiated As Boolean = False
    Private _exchangeRateDate_Import_IsInstantiated As Boolean = False
    Private _exchangeRateDate_InvalidImport_IsInstantiated As Boolean = False
    Private _exchangeRateDate_ValidImport_IsInstantiated As Boolean = False
    Private _exchangeRateDateImport_Delete_IsInstantiated As Boolean = False
    Private _exchangeRateDateImport_DeleteInvalid_IsInstantiated As Boolean = False
    Private _exchangeRateDateImport_Validate_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _exchangeRateImport comes after _exchangeRateDateImport because, after "exchangeRate", "D"
    ''' precedes "I". _exchangeRateSource then closes the group with S.
    ''' </summary>
    Private _exchangeRateImport_Delete_IsInstantiated As Boolean = False
    Private _exchangeRateImport_DeleteInvalid_IsInstantiated As Boolean = False
    Private _exchangeRateImport_Validate_IsInstantiated As Boolean = False
    Private _exchangeRateSource_IsInstantiated As Boolean = False
    Private _expenseCategory_IsInstantiated As Boolean = False
    Private _expenseType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _expenseType has one suffixed flag, ByTaxProperty, using the same "By" form as
    ''' _clientExtensionType_ByProjectID.
    ''' </summary>
    Private _expenseType_ByTaxProperty_IsInstantiated As Boolean = False
    Private _extensionStatus_IsInstantiated As Boolean = False
    Private _extensionType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _extensionType_ExtensionDate repeats the word Extension in its suffix. The sort sees only
    ''' the full text, so it lands after _extensionType as that item's single variant.
    ''' </summary>
    Private _extensionType_ExtensionDate_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The next item name begins a new letter, and "fBAR" compares as "fbar". That is why _fileRef,
    ''' read as "fi", comes after it.
    ''' </summary>
    Private _fBARAccountType_IsInstantiated As Boolean = False
    Private _fileRef_IsInstantiated As Boolean = False
    Private _fileRef_FileStorageList_IsInstantiated As Boolean = False
    Private _fileRef_OrphanList_IsInstantiated As Boolean = False
    Private _fileSubType_IsInstantiated As Boolean = False
    Private _filingMethod_IsInstantiated As Boolean = False
    Private _filingStatus_IsInstantiated As Boolean = False
    Private _foreignTaxStatus_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Digits inside names sort before letters and by their own value. _form1099AnswerType
    ''' therefore precedes _form5471FiledType, and both precede _fragment, where "fo" precedes "fr".
    ''' </summary>
    Private _form1099AnswerType_IsInstantiated As Boolean = False
    Private _form5471FiledType_IsInstantiated As Boolean = False
    Private _fragment_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _fTCPaymentType compares as "ftc...". That places it after _fragment, where "fr" precedes
    ''' "ft", even though the capital T might look as if it should sort first.
    ''' </summary>
    Private _fTCPaymentType_IsInstantiated As Boolean = False
    Private _giftCorpType_IsInstantiated As Boolean = False
    Private _helpText_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _helpText_All is the only suffixed flag for _helpText. Together with _config_HelpTextUpdate,
    ''' it is one of two help-text names kept in different parts of the list.
    ''' </summary>
    Private _helpText_All_IsInstantiated As Boolean = False
    Private _hourOfDay_IsInstantiated As Boolean = False
    Private _hSACoverageType_IsInstantiated As Boolean = False
    Private _identityType_IsInstantiated As Boolean = False
    Private _improvementType_IsInstantiated As Boolean = False
    Private _incomeType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _iRAType and _iSAType follow _incomeType because "in" precedes "ir", which precedes "is".
    ''' </summary>
    Private _iRAType_IsInstantiated As Boolean = False
    Private _iSAType_IsInstantiated As Boolean = False
    Private _jobTitle_IsInstantiated As Boolean = False
    Private _jobTitleGroup_IsInstantiated As Boolean = False
    Private _kPIReportStatus_IsInstantiated As Boolean = False
    Private _kPIStatus_IsInstantiated As Boolean = False
    Private _lastTaxFileYearType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _legacyProject has CanNotBeConverted and List suffixes, and _legacyProjectStatus follows
    ''' them under the underscore-before-letters rule.
    ''' </summary>
    Private _legacyProject_IsInstantiated As Boolean = False
    Private _legacyProject_CanNotBeConverted_IsInstantiated As Boolean = False
    Private _legacyProject_List_IsInstantiated As Boolean = False
    Private _legacyProjectStatus_IsInstantiated As Boolean = False
    Private _lifeInsuranceType_IsInstantiated As Boolean = False
    Private _livedWith_IsInstantiated As Boolean = False
    Private _localDateTime_IsInstantiated As Boolean = False
    Private _location_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _login and _loginSession are separate items. _loginSession_Overnight is the only suffixed
    ''' flag among them, and _overnight appears further down as an item of its own.
    ''' </summary>
    Private _login_IsInstantiated As Boolean = False
    Private _loginSession_IsInstantiated As Boolean = False
    Private _loginSession_Overnight_IsInstantiated As Boolean = False
    Private _maritalStatus_IsInstantiated As Boolean = False
    Private _monthOfYear_IsInstantiated As Boolean = False
    Private _nationalityType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _office carries both List and SimpleList. The SimpleList suffix recurs for many items later
    ''' in the file.
    ''' </summary>
    Private _office_IsInstantiated As Boolean = False
    Private _office_List_IsInstantiated As Boolean = False
    Private _office_SimpleList_IsInstantiated As Boolean = False
    Private _overnight_IsInstantiated As Boolean = False
    Private _parentUserGroup_IsInstantiated As Boolean = False
    Private _paymentBasisType_IsInstantiated As Boolean = False
    Private _pensionContributionType_IsInstantiated As Boolean = False
    Private _pensionType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _permissions and _permissionType differ by one letter. "_permissions" sorts first because
    ''' its s precedes the T of Type once case is ignored, and _permissions_Web sits between them.
    ''' </summary>
    Private _permissions_IsInstantiated As Boolean = False
    Private _permissions_Web_IsInstantiated As Boolean = False
    Private _permissionType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _project's suffixes include several long report-style names. The "DIH" suffixes precede the
    ''' "DIR" ones because h precedes r, and within each set the order is decided further along the
    ''' name, for example ByProjectComplexity before List before Summary.
    ''' </summary>
    Private _project_IsInstantiated As Boolean = False
    Private _project_AssignedToUID_IsInstantiated As Boolean = False
    Private _project_AtRiskList_IsInstantiated As Boolean = False
    Private _project_CalcTotals_IsInstantiated As Boolean = False
    Private _project_ChildList_IsInstantiated As Boolean = False
    Private _project_Copy_IsInstantiated As Boolean = False
    Private _project_CurrentSimpleList_IsInstantiated As Boolean = False
    Private _project_DIHKPIPerformanceByProjectComplexitySummaryList_IsInstantiated As Boolean = False
    Private _project_DIHKPIPerformanceList_IsInstantiated As Boolean = False
    Private _project_DIHKPIPerformanceSummaryList_IsInstantiated As Boolean = False
    Private _project_DIRKPIPerformanceByTeamMemberList_IsInstantiated As Boolean = False
    Private _project_DIRKPIPerformanceByTeamMemberSummaryList_IsInstantiated As Boolean = False
    Private _project_DIRKPIPerformanceList_IsInstantiated As Boolean = False
    Private _project_DIRKPIPerformanceSummaryList_IsInstantiated As Boolean = False
    Private _project_FileholderList_IsInstantiated As Boolean = False
    Private _project_HasWorkFlowTypeChangedCount_IsInstantiated As Boolean = False
    Private _project_List_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The four PipelinePerformance suffixes order as ByTeamRoleList, ByTeamRoleSummaryList, List,
    ''' SummaryList. The shorter "ByTeamRoleList" wins over "ByTeamRoleSummaryList" at l against s.
    ''' </summary>
    Private _project_PipelinePerformanceByTeamRoleList_IsInstantiated As Boolean = False
    Private _project_PipelinePerformanceByTeamRoleSummaryList_IsInstantiated As Boolean = False
    Private _project_PipelinePerformanceList_IsInstantiated As Boolean = False
    Private _project_PipelinePerformanceSummaryList_IsInstantiated As Boolean = False
    Private _project_RelatedList_IsInstantiated As Boolean = False
    Private _project_SimpleList_IsInstantiated As Boolean = False
    ''' <summary>
    ''' After _project's variants come longer item names such as _projectAction, _projectComplexity
    ''' and _projectEfficiency. Each is followed immediately by its own suffixes.
    ''' </summary>
    Private _projectAction_IsInstantiated As Boolean = False
    Private _projectAction_List_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The three complexity items, _projectComplexity, _projectComplexityType and
    ''' _projectComplexityValue, are separate item names with no suffixes. They order by the text
    ''' after "Complexity": nothing, then T, then V.
    ''' </summary>
    Private _projectComplexity_IsInstantiated As Boolean = False
    Private _projectComplexityType_IsInstantiated As Boolean = False
    Private _projectComplexityValue_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _projectEfficiency has six suffixed flags, from ByClientList to TeamMemberPerformanceList.
    ''' _projectTypeEfficiency is a different item further down, sorted under _projectType.
    ''' </summary>
    Private _projectEfficiency_IsInstantiated As Boolean = False
    Private _projectEfficiency_ByClientList_IsInstantiated As Boolean = False
    Private _projectEfficiency_ByProjectList_IsInstantiated As Boolean = False
    Private _projectEfficiency_ByTeamMemberList_IsInstantiated As Boolean = False
    Private _projectEfficiency_List_IsInstantiated As Boolean = False
    Private _projectEfficiency_Refresh_IsInstantiated As Boolean = False
    Private _projectEfficiency_TeamMemberPerformanceList_IsInstantiated As Boolean = False
    Private _projectPrice_IsInstantiated As Boolean = False
    Private _projectPrice_Insert_IsInstantiated As Boolean = False
    Private _projectQuality_IsInstantiated As Boolean = False
    Private _projectQuality_ByAssessorList_IsInstantiated As Boolean = False
    Private _projectQuality_ByTeamMemberList_IsInstantiated As Boolean = False
    Private _projectQuality_ByTeamMemberRoleList_IsInstantiated As Boolean = False
    Private _projectQuality_Count_IsInstantiated As Boolean = False
    Private _projectQuality_List_IsInstantiated As Boolean = False
    Private _projectQuality_NotRequired_IsInstantiated As Boolean = False
    Private _projectQuality_Refresh_IsInstantiated As Boolean = False
    Private _projectQuality_ReportList_IsInstantiated As Boolean = False
    Private _projectQuality_ToDoList_IsInstantiated As Boolean = False
    Private _projectStatus_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _projectType's only suffix is SimpleList, and the two items built on it,
    ''' _projectTypeEfficiency and _projectTypeExtensionType, follow in E-then-E order settled at
    ''' "ff" against "xt".
    ''' </summary>
    Private _projectType_IsInstantiated As Boolean = False
    Private _projectType_SimpleList_IsInstantiated As Boolean = False
    Private _projectTypeEfficiency_IsInstantiated As Boolean = False
    Private _projectTypeExtensionType_IsInstantiated As Boolean = False
    Private _providerType_IsInstantiated As Boolean = False
    Private _qualityDesc_IsInstantiated As Boolean = False
    Private _qualityRating_IsInstantiated As Boolean = False
    Private _questionInfoStatus_IsInstantiated As Boolean = False
    Private _questionScreen_IsInstantiated As Boolean = False
    Private _questionScreen_SortOrder_IsInstantiated As Boolean = False
    Private _questionSet_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _refreshIndexes and _refreshViews are single flags, unrelated by name to the many Refresh
    ''' suffixes elsewhere in the list.
    ''' </summary>
    Private _refreshIndexes_IsInstantiated As Boolean = False
    Private _refreshViews_IsInstantiated As Boolean = False
    Private _remoteServer_IsInstantiated As Boolean = False
    Private _remoteServer_UpdateScript_IsInstantiated As Boolean = False
    Private _remoteServerType_IsInstantiated As Boolean = False
    Private _reportSection_IsInstantiated As Boolean = False
    Private _residenceStatus_IsInstantiated As Boolean = False
    Private _residenceType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _reviewStatus_FFEligibility is its only suffix. Because case is ignored it sorts as
    ''' "ffeligibility".
    ''' </summary>
    Private _reviewStatus_IsInstantiated As Boolean = False
    Private _reviewStatus_FFEligibility_IsInstantiated As Boolean = False
    Private _revokeAndGrant_IsInstantiated As Boolean = False
    Private _rowSecurity_IsInstantiated As Boolean = False
    Private _scheduleK1AvailabilityType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _serverEdition is one flag. Like every line in this block, it is only text between #If False
    ''' and #End If, so it does not declare a field in the compiled class.
    ''' </summary>
    Private _serverEdition_IsInstantiated As Boolean = False
    Private _serviceLine_IsInstantiated As Boolean = False
    Private _serviceLineRole_IsInstantiated As Boolean = False
    Private _sex_IsInstantiated As Boolean = False
    Private _signatureAuthorityRefType_IsInstantiated As Boolean = False
    Private _sIPType_IsInstantiated As Boolean = False
    Private _spouseDeduction_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The "sQL" items compare as "sql", after "sp" of _spouseDeduction and before "sy" of
    ''' _sysDate. Among them the order is Access, RoleMember and User by the letter after "sQL".
    ''' </summary>
    Private _sQLAccess_IsInstantiated As Boolean = False
    Private _sQLRoleMember_AddAll_IsInstantiated As Boolean = False
    Private _sQLRoleMember_DropAll_IsInstantiated As Boolean = False
    Private _sQLUser_Invalid_IsInstantiated As Boolean = False
    Private _sQLUser_Missing_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _sysDate and _sysDateTime are separate items. The underscore ending "_sysDate_" ranks it
    ''' before the T of DateTime.
    ''' </summary>
    Private _sysDate_IsInstantiated As Boolean = False
    Private _sysDateTime_IsInstantiated As Boolean = False
    ''' <summary>
    ''' From here the tax-detail items mostly come in families. Each has a base flag plus _List and
    ''' _SimpleList flags, some add a _CodeGen flag, and some split into US and NonUS flags that
    ''' carry their own List and SimpleList variants. Adding a family means adding one flag for each
    ''' variant, each in its sorted place.
    ''' </summary>
    Private _taxAdvanceChildTaxCredit_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Tax families differ in shape. Here the base flag has plain List and SimpleList suffixes,
    ''' while the next family uses Paid and Received with List and SimpleList fused onto them, as in
    ''' PaidList, and has no plain List of its own.
    ''' </summary>
    Private _taxAdvanceChildTaxCredit_List_IsInstantiated As Boolean = False
    Private _taxAdvanceChildTaxCredit_SimpleList_IsInstantiated As Boolean = False
    Private _taxAlimony_IsInstantiated As Boolean = False
    Private _taxAlimony_CodeGen_IsInstantiated As Boolean = False
    Private _taxAlimony_Paid_IsInstantiated As Boolean = False
    Private _taxAlimony_PaidList_IsInstantiated As Boolean = False
    Private _taxAlimony_PaidSimpleList_IsInstantiated As Boolean = False
    Private _taxAlimony_Received_IsInstantiated As Boolean = False
    Private _taxAlimony_ReceivedList_IsInstantiated As Boolean = False
    Private _taxAlimony_ReceivedSimpleList_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxAuthority is a single flag between two families. It sorts after all of _taxAlimony's
    ''' suffixes because "al" precedes "au".
    ''' </summary>
    Private _taxAuthority_IsInstantiated As Boolean = False
    Private _taxCapitalGain_IsInstantiated As Boolean = False
    Private _taxCapitalGain_CodeGen_IsInstantiated As Boolean = False
    Private _taxCapitalGain_List_IsInstantiated As Boolean = False
    Private _taxCapitalGain_SimpleList_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxCapitalGainProperty is a separate family that follows _taxCapitalGain's suffixes by the
    ''' underscore rule. Its own Improvement and RentalPeriod families follow it the same way, each
    ''' with List and SimpleList.
    ''' </summary>
    Private _taxCapitalGainProperty_IsInstantiated As Boolean = False
    Private _taxCapitalGainProperty_CodeGen_IsInstantiated As Boolean = False
    Private _taxCapitalGainProperty_List_IsInstantiated As Boolean = False
    Private _taxCapitalGainProperty_SimpleList_IsInstantiated As Boolean = False
    Private _taxCapitalGainPropertyImprovement_IsInstantiated As Boolean = False
    Private _taxCapitalGainPropertyImprovement_List_IsInstantiated As Boolean = False
    Private _taxCapitalGainPropertyImprovement_SimpleList_IsInstantiated As Boolean = False
    Private _taxCapitalGainPropertyRentalPeriod_IsInstantiated As Boolean = False
    Private _taxCapitalGainPropertyRentalPeriod_List_IsInstantiated As Boolean = False
    Private _taxCapitalGainPropertyRentalPeriod_SimpleList_IsInstantiated As Boolean = False
    Private _taxCharityContribution_IsInstantiated As Boolean = False
    Private _taxCharityContribution_CodeGen_IsInstantiated As Boolean = False
    Private _taxCharityContribution_List_IsInstantiated As Boolean = False
    Private _taxCharityContribution_SimpleList_IsInstantiated As Boolean = False
    Private _taxCompany_IsInstantiated As Boolean = False
    Private _taxCompany_List_IsInstantiated As Boolean = False
    Private _taxCompany_SimpleList_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxCreditStatus is a lone flag placed between _taxCompany's suffixes and _taxDependent by
    ''' its "cr" spelling.
    ''' </summary>
    Private _taxCreditStatus_IsInstantiated As Boolean = False
    Private _taxDependent_IsInstantiated As Boolean = False
    Private _taxDependent_CodeGen_IsInstantiated As Boolean = False
    Private _taxDependent_List_IsInstantiated As Boolean = False
    Private _taxDependent_SimpleList_IsInstantiated As Boolean = False
    Private _taxDependentExpense_IsInstantiated As Boolean = False
    Private _taxDependentExpense_CodeGen_IsInstantiated As Boolean = False
    Private _taxDependentExpense_List_IsInstantiated As Boolean = False
    Private _taxDependentExpense_SimpleList_IsInstantiated As Boolean = False
    Private _taxDependentProvider_IsInstantiated As Boolean = False
    Private _taxDependentProvider_CodeGen_IsInstantiated As Boolean = False
    Private _taxDependentProvider_List_IsInstantiated As Boolean = False
    Private _taxDependentProvider_SimpleList_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Besides the usual CodeGen, _taxDependentProvider has a second generator-style suffix,
    ''' TSJTypeCodeGen. It sorts last in the family because "t" follows "s" of SimpleList.
    ''' </summary>
    Private _taxDependentProvider_TSJTypeCodeGen_IsInstantiated As Boolean = False
    Private _taxDividend_IsInstantiated As Boolean = False
    Private _taxDividend_CodeGen_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxDividend splits into NonUS and US, each with List and SimpleList fused onto it. NonUS
    ''' comes first because n precedes u, and the family has no plain List suffix.
    ''' </summary>
    Private _taxDividend_NonUS_IsInstantiated As Boolean = False
    Private _taxDividend_NonUSList_IsInstantiated As Boolean = False
    Private _taxDividend_NonUSSimpleList_IsInstantiated As Boolean = False
    Private _taxDividend_US_IsInstantiated As Boolean = False
    Private _taxDividend_USList_IsInstantiated As Boolean = False
    Private _taxDividend_USSimpleList_IsInstantiated As Boolean = False
    Private _taxEmployer_IsInstantiated As Boolean = False
    Private _taxEmployer_CodeGen_IsInstantiated As Boolean = False
    Private _taxEmployer_List_IsInstantiated As Boolean = False
    Private _taxEmployer_SimpleList_IsInstantiated As Boolean = False
    Private _taxEmployment_IsInstantiated As Boolean = False
    Private _taxEmployment_CodeGen_IsInstantiated As Boolean = False
    Private _taxEmployment_List_IsInstantiated As Boolean = False
    Private _taxEmployment_SimpleList_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxEmploymentStockOption has the NonUS/US split but no CodeGen flag, unlike _taxDividend
    ''' just above.
    ''' </summary>
    Private _taxEmploymentStockOption_IsInstantiated As Boolean = False
    Private _taxEmploymentStockOption_NonUS_IsInstantiated As Boolean = False
    Private _taxEmploymentStockOption_NonUSList_IsInstantiated As Boolean = False
    Private _taxEmploymentStockOption_NonUSSimpleList_IsInstantiated As Boolean = False
    Private _taxEmploymentStockOption_US_IsInstantiated As Boolean = False
    Private _taxEmploymentStockOption_USList_IsInstantiated As Boolean = False
    Private _taxEmploymentStockOption_USSimpleList_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxExpense has no plain List or SimpleList. Its FEIE, NonUS and US forms each have a List
    ''' suffix and an ...ExpenseSimpleList suffix, and the ...ExpenseSimpleList name sorts before
    ''' the matching List name, as in NonUSExpenseSimpleList before NonUSList.
    ''' </summary>
    Private _taxExpense_IsInstantiated As Boolean = False
    Private _taxExpense_FEIEExpenseSimpleList_IsInstantiated As Boolean = False
    Private _taxExpense_FEIEList_IsInstantiated As Boolean = False
    Private _taxExpense_NonUSExpenseSimpleList_IsInstantiated As Boolean = False
    Private _taxExpense_NonUSList_IsInstantiated As Boolean = False
    Private _taxExpense_USExpenseSimpleList_IsInstantiated As Boolean = False
    Private _taxExpense_USList_IsInstantiated As Boolean = False
    Private _taxFBAR_IsInstantiated As Boolean = False
    ''' <summary>
    ''' CalcTotals appears on _taxFBAR and again on _taxPFIC further down. It sorts before CodeGen
    ''' within _taxFBAR because "ca" precedes "co".
    ''' </summary>
    Private _taxFBAR_CalcTotals_IsInstantiated As Boolean = False
    Private _taxFBAR_CodeGen_IsInstantiated As Boolean = False
    Private _taxFBAR_List_IsInstantiated As Boolean = False
    Private _taxFBAR_SimpleList_IsInstantiated As Boolean = False
    Private _taxFileBy_IsInstantiated As Boolean = False
    Private _taxGift_IsInstantiated As Boolean = False
    Private _taxGift_CodeGen_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxGift uses FromCorp, FromPerson and ToPerson forms, each with its own List and
    ''' SimpleList. It also has a TSJTypeCodeGen suffix like _taxDependentProvider.
    ''' </summary>
    Private _taxGift_FromCorp_IsInstantiated As Boolean = False
    Private _taxGift_FromCorpList_IsInstantiated As Boolean = False
    Private _taxGift_FromCorpSimpleList_IsInstantiated As Boolean = False
    Private _taxGift_FromPerson_IsInstantiated As Boolean = False
    Private _taxGift_FromPersonList_IsInstantiated As Boolean = False
    Private _taxGift_FromPersonSimpleList_IsInstantiated As Boolean = False
    Private _taxGift_ToPerson_IsInstantiated As Boolean = False
    Private _taxGift_ToPersonList_IsInstantiated As Boolean = False
    Private _taxGift_ToPersonSimpleList_IsInstantiated As Boolean = False
    Private _taxGift_TSJTypeCodeGen_IsInstantiated As Boolean = False
    Private _taxHomeHistory_IsInstantiated As Boolean = False
    Private _taxHomeHistory_CodeGen_IsInstantiated As Boolean = False
    Private _taxHomeHistory_List_IsInstantiated As Boolean = False
    Private _taxHomeHistory_SimpleList_IsInstantiated As Boolean = False
    Private _taxHousehold_IsInstantiated As Boolean = False
    Private _taxHousehold_CodeGen_IsInstantiated As Boolean = False
    Private _taxHousehold_List_IsInstantiated As Boolean = False
    Private _taxHousehold_SimpleList_IsInstantiated As Boolean = False
    Private _taxInterest_IsInstantiated As Boolean = False
    Private _taxInterest_CodeGen_IsInstantiated As Boolean = False
    Private _taxInterest_NonUS_IsInstantiated As Boolean = False
    Private _taxInterest_NonUSList_IsInstantiated As Boolean = False
    Private _taxInterest_NonUSSimpleList_IsInstantiated As Boolean = False
    Private _taxInterest_US_IsInstantiated As Boolean = False
    Private _taxInterest_USList_IsInstantiated As Boolean = False
    Private _taxInterest_USSimpleList_IsInstantiated As Boolean = False
    Private _taxIRAContribution_IsInstantiated As Boolean = False
    Private _taxIRAContribution_CodeGen_IsInstantiated As Boolean = False
    Private _taxIRAContribution_List_IsInstantiated As Boolean = False
    Private _taxIRAContribution_SimpleList_IsInstantiated As Boolean = False
    Private _taxPayment_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxPayment has the most mixed shape: IRS, NonUS and USState forms with List and SimpleList,
    ''' plus four CodeGen suffixes. Their order is USEstimate before USExtension (s before x), then
    ''' USState, USStateList, USStatePriorYearBalanceCodeGen, USStateRefundCodeGen and
    ''' USStateSimpleList.
    ''' </summary>
    Private _taxPayment_IRS_IsInstantiated As Boolean = False
    Private _taxPayment_IRSList_IsInstantiated As Boolean = False
    Private _taxPayment_IRSSimpleList_IsInstantiated As Boolean = False
    Private _taxPayment_NonUS_IsInstantiated As Boolean = False
    Private _taxPayment_NonUSList_IsInstantiated As Boolean = False
    Private _taxPayment_NonUSSimpleList_IsInstantiated As Boolean = False
    Private _taxPayment_USEstimateCodeGen_IsInstantiated As Boolean = False
    Private _taxPayment_USExtensionCodeGen_IsInstantiated As Boolean = False
    Private _taxPayment_USState_IsInstantiated As Boolean = False
    Private _taxPayment_USStateList_IsInstantiated As Boolean = False
    Private _taxPayment_USStatePriorYearBalanceCodeGen_IsInstantiated As Boolean = False
    Private _taxPayment_USStateRefundCodeGen_IsInstantiated As Boolean = False
    Private _taxPayment_USStateSimpleList_IsInstantiated As Boolean = False
    Private _taxPaymentType_IsInstantiated As Boolean = False
    Private _taxPeriod_IsInstantiated As Boolean = False
    ''' <summary>
    ''' "PFIC" compares as "pfic", so _taxPFIC follows _taxPeriod (e before f).
    ''' _taxPreferredSavingsAccountType follows _taxPFICSale because f precedes r.
    ''' </summary>
    Private _taxPFIC_IsInstantiated As Boolean = False
    Private _taxPFIC_CalcTotals_IsInstantiated As Boolean = False
    Private _taxPFIC_List_IsInstantiated As Boolean = False
    Private _taxPFIC_SimpleList_IsInstantiated As Boolean = False
    Private _taxPFICSale_IsInstantiated As Boolean = False
    Private _taxPFICSale_List_IsInstantiated As Boolean = False
    Private _taxPFICSale_SimpleList_IsInstantiated As Boolean = False
    Private _taxPreferredSavingsAccountType_IsInstantiated As Boolean = False
    Private _taxProperty_IsInstantiated As Boolean = False
    Private _taxProperty_CodeGen_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxProperty uses GridList where most families use List, and it still has SimpleList. The
    ''' next family, _taxPropertyExpense, has FullList and List but no SimpleList.
    ''' </summary>
    Private _taxProperty_GridList_IsInstantiated As Boolean = False
    Private _taxProperty_SimpleList_IsInstantiated As Boolean = False
    Private _taxPropertyExpense_IsInstantiated As Boolean = False
    Private _taxPropertyExpense_CodeGen_IsInstantiated As Boolean = False
    Private _taxPropertyExpense_FullList_IsInstantiated As Boolean = False
    Private _taxPropertyExpense_List_IsInstantiated As Boolean = False
    Private _taxPropertyImprovement_IsInstantiated As Boolean = False
    Private _taxPropertyImprovement_CodeGen_IsInstantiated As Boolean = False
    Private _taxPropertyImprovement_List_IsInstantiated As Boolean = False
    Private _taxPropertyImprovement_SimpleList_IsInstantiated As Boolean = False
    Private _taxRelationship_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Each _taxReturn_ flag is distinct from the same-named detail family elsewhere in the list.
    ''' For example, _taxReturn_PFIC and _taxPFIC are separate fields, so setting one leaves the
    ''' other False.
    ''' </summary>
    Private _taxReturn_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The _taxReturn_ suffixes put the qualifier in a different place from the detail families.
    ''' For example, AlimonyPaid here matches _taxAlimony_Paid, and USDividend matches
    ''' _taxDividend_US, so a search by one spelling will not find the other.
    ''' </summary>
    Private _taxReturn_AdvanceChildTaxCredit_IsInstantiated As Boolean = False
    Private _taxReturn_AlimonyPaid_IsInstantiated As Boolean = False
    Private _taxReturn_AlimonyReceived_IsInstantiated As Boolean = False
    Private _taxReturn_BankAccount_IsInstantiated As Boolean = False
    Private _taxReturn_BFR_IsInstantiated As Boolean = False
    Private _taxReturn_CalcTotals_IsInstantiated As Boolean = False
    Private _taxReturn_Cancel_IsInstantiated As Boolean = False
    Private _taxReturn_CapitalGainProperty_IsInstantiated As Boolean = False
    Private _taxReturn_CapitalGainPropertyImprovement_IsInstantiated As Boolean = False
    Private _taxReturn_CapitalGainPropertyRentalPeriod_IsInstantiated As Boolean = False
    Private _taxReturn_Client_IsInstantiated As Boolean = False
    Private _taxReturn_Commit_IsInstantiated As Boolean = False
    Private _taxReturn_Complete_IsInstantiated As Boolean = False
    Private _taxReturn_Confirm_IsInstantiated As Boolean = False
    Private _taxReturn_ConsentEmailSentDateTime_IsInstantiated As Boolean = False
    Private _taxReturn_Copy_IsInstantiated As Boolean = False
    Private _taxReturn_CopyFromList_IsInstantiated As Boolean = False
    Private _taxReturn_CorrespondenceAddress_IsInstantiated As Boolean = False
    Private _taxReturn_DataSubmissionReport_IsInstantiated As Boolean = False
    Private _taxReturn_DataSubmissionReportRequired_IsInstantiated As Boolean = False
    Private _taxReturn_DateLeftUS_IsInstantiated As Boolean = False
    Private _taxReturn_Dependent_IsInstantiated As Boolean = False
    Private _taxReturn_DependentExpense_IsInstantiated As Boolean = False
    Private _taxReturn_EducationExpense_IsInstantiated As Boolean = False
    Private _taxReturn_Expenses_IsInstantiated As Boolean = False
    Private _taxReturn_FATCAAsset_IsInstantiated As Boolean = False
    Private _taxReturn_FBAR_IsInstantiated As Boolean = False
    Private _taxReturn_FBARAsset_IsInstantiated As Boolean = False
    Private _taxReturn_FEIE_IsInstantiated As Boolean = False
    Private _taxReturn_FEIEExpense_IsInstantiated As Boolean = False
    Private _taxReturn_Filing_IsInstantiated As Boolean = False
    Private _taxReturn_FrontloadChecklistReport_IsInstantiated As Boolean = False
    Private _taxReturn_Gift_IsInstantiated As Boolean = False
    Private _taxReturn_Health_IsInstantiated As Boolean = False
    Private _taxReturn_HomeHistory_IsInstantiated As Boolean = False
    Private _taxReturn_Household_IsInstantiated As Boolean = False
    Private _taxReturn_HSAContribution_IsInstantiated As Boolean = False
    Private _taxReturn_HSADistribution_IsInstantiated As Boolean = False
    Private _taxReturn_IPPIN_IsInstantiated As Boolean = False
    Private _taxReturn_IRAAccount_IsInstantiated As Boolean = False
    ''' <summary>
    ''' IRSConsent1 precedes IRSConsent2 by digit value, and both precede IRSStimulusPayment because
    ''' c precedes s.
    ''' </summary>
    Private _taxReturn_IRSConsent1_IsInstantiated As Boolean = False
    Private _taxReturn_IRSConsent2_IsInstantiated As Boolean = False
    Private _taxReturn_IRSStimulusPayment_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Because case is ignored, ISA and IsConfirmNotification compare as "isa" and "isc", so ISA
    ''' sorts first. The two "Is" suffixes then follow it in alphabetical order.
    ''' </summary>
    Private _taxReturn_ISA_IsInstantiated As Boolean = False
    Private _taxReturn_IsConfirmNotification_IsInstantiated As Boolean = False
    Private _taxReturn_IsConsentEmailRequired_IsInstantiated As Boolean = False
    Private _taxReturn_LastTaxFileYear_IsInstantiated As Boolean = False
    Private _taxReturn_LifeInsurance_IsInstantiated As Boolean = False
    Private _taxReturn_List_IsInstantiated As Boolean = False
    Private _taxReturn_Main_IsInstantiated As Boolean = False
    Private _taxReturn_MaritalStatus_IsInstantiated As Boolean = False
    Private _taxReturn_Nationality_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The NonUS suffixes form one alphabetical run from CapitalGainNonProperty to
    ''' UnemploymentBenefit. Nothing here pairs them with the US run further down, and the two runs
    ''' do not list the same subjects.
    ''' </summary>
    Private _taxReturn_NonUSCapitalGainNonProperty_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSCompany_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSDividend_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSEmployerPension_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSEmployment_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSEmploymentIncome_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSEmploymentStockOption_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSFund_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSInterest_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSPartnership_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSPrivatePension_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSSelfEmployment_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSSelfEmploymentExpense_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSSelfEmploymentVehicle_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSTaxPaid_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSTrust_IsInstantiated As Boolean = False
    Private _taxReturn_NonUSUnemploymentBenefit_IsInstantiated As Boolean = False
    Private _taxReturn_OtherInfo_IsInstantiated As Boolean = False
    Private _taxReturn_PFIC_IsInstantiated As Boolean = False
    Private _taxReturn_PFICSale_IsInstantiated As Boolean = False
    Private _taxReturn_ProformaPendingList_IsInstantiated As Boolean = False
    Private _taxReturn_PropertyExpense_IsInstantiated As Boolean = False
    Private _taxReturn_PropertyImprovement_IsInstantiated As Boolean = False
    Private _taxReturn_PropertyIncome_IsInstantiated As Boolean = False
    Private _taxReturn_QualifiedHealthPlan_IsInstantiated As Boolean = False
    ''' <summary>
    ''' QuestionScreen precedes QuestionScreenCount (the shorter prefix first), and both precede
    ''' QuestionSet because "scr" sorts before "set".
    ''' </summary>
    Private _taxReturn_QuestionScreen_IsInstantiated As Boolean = False
    Private _taxReturn_QuestionScreenCount_IsInstantiated As Boolean = False
    Private _taxReturn_QuestionSet_IsInstantiated As Boolean = False
    Private _taxReturn_ReadyToSendToCCH_IsInstantiated As Boolean = False
    Private _taxReturn_ResetCCHExport_IsInstantiated As Boolean = False
    Private _taxReturn_ResidentialAddress_IsInstantiated As Boolean = False
    Private _taxReturn_Search_IsInstantiated As Boolean = False
    Private _taxReturn_Simple_IsInstantiated As Boolean = False
    Private _taxReturn_SIPP_IsInstantiated As Boolean = False
    Private _taxReturn_Start_IsInstantiated As Boolean = False
    Private _taxReturn_StateFiling_IsInstantiated As Boolean = False
    Private _taxReturn_StateFilingIdentity_IsInstantiated As Boolean = False
    Private _taxReturn_SubTitleList_IsInstantiated As Boolean = False
    Private _taxReturn_TermsConsent_IsInstantiated As Boolean = False
    Private _taxReturn_UpdateName_IsInstantiated As Boolean = False
    ''' <summary>
    ''' The US suffixes run from CapitalGainNonProperty to UnemploymentBenefit. UpdateName sits just
    ''' before them because "up" precedes "us".
    ''' </summary>
    Private _taxReturn_USCapitalGainNonProperty_IsInstantiated As Boolean = False
    Private _taxReturn_USCharityContribution_IsInstantiated As Boolean = False
    Private _taxReturn_USDividend_IsInstantiated As Boolean = False
    Private _taxReturn_USEmploymentIncome_IsInstantiated As Boolean = False
    Private _taxReturn_USEmploymentStockOption_IsInstantiated As Boolean = False
    Private _taxReturn_USGovtPayment_IsInstantiated As Boolean = False
    Private _taxReturn_USInterest_IsInstantiated As Boolean = False
    Private _taxReturn_USPartnership_IsInstantiated As Boolean = False
    Private _taxReturn_USProperty_IsInstantiated As Boolean = False
    Private _taxReturn_USRetirement_IsInstantiated As Boolean = False
    Private _taxReturn_USSelfEmployment_IsInstantiated As Boolean = False
    Private _taxReturn_USSelfEmploymentExpense_IsInstantiated As Boolean = False
    Private _taxReturn_USSelfEmploymentVehicle_IsInstantiated As Boolean = False
    Private _taxReturn_USStudentLoan_IsInstantiated As Boolean = False
    Private _taxReturn_USTaxPaid_IsInstantiated As Boolean = False
    Private _taxReturn_USTravel_IsInstantiated As Boolean = False
    Private _taxReturn_USUnemploymentBenefit_IsInstantiated As Boolean = False
    Private _taxReturn_ValidQuestionSet_IsInstantiated As Boolean = False
    Private _taxReturn_VirtualCurrency_IsInstantiated As Boolean = False
    Private _taxReturn_WebList_IsInstantiated As Boolean = False
    Private _taxReturn_WinScreenList_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxReturnComplexity and the items after it follow every _taxReturn_ suffix because the
    ''' underscore ranks before C. _taxReturnTypeCaption's suffixes All and List sit inside its own
    ''' short run.
    ''' </summary>
    Private _taxReturnComplexity_IsInstantiated As Boolean = False
    Private _taxReturnComplexity_Refresh_IsInstantiated As Boolean = False
    Private _taxReturnFile_IsInstantiated As Boolean = False
    Private _taxReturnStatus_IsInstantiated As Boolean = False
    Private _taxReturnType_IsInstantiated As Boolean = False
    Private _taxReturnTypeCaption_IsInstantiated As Boolean = False
    Private _taxReturnTypeCaption_All_IsInstantiated As Boolean = False
    Private _taxReturnTypeCaption_List_IsInstantiated As Boolean = False
    Private _taxReturnTypeCountry_IsInstantiated As Boolean = False
    Private _taxReturnTypeIncomeType_IsInstantiated As Boolean = False
    Private _taxReturnTypeTaxPeriod_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxSelfEmployment has CodeGen plus the NonUS/US split. _taxSelfEmploymentExpense repeats
    ''' the split and adds OtherCodeGen between its NonUS and US forms, o falling between n and u.
    ''' </summary>
    Private _taxSelfEmployment_IsInstantiated As Boolean = False
    Private _taxSelfEmployment_CodeGen_IsInstantiated As Boolean = False
    Private _taxSelfEmployment_NonUS_IsInstantiated As Boolean = False
    Private _taxSelfEmployment_NonUSList_IsInstantiated As Boolean = False
    Private _taxSelfEmployment_NonUSSimpleList_IsInstantiated As Boolean = False
    Private _taxSelfEmployment_US_IsInstantiated As Boolean = False
    Private _taxSelfEmployment_USList_IsInstantiated As Boolean = False
    Private _taxSelfEmployment_USSimpleList_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentExpense_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentExpense_NonUS_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentExpense_NonUSList_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentExpense_NonUSSimpleList_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentExpense_OtherCodeGen_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentExpense_US_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentExpense_USList_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentExpense_USSimpleList_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentVehicle_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentVehicle_CodeGen_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxSelfEmploymentVehicle has the NonUS and US List and SimpleList suffixes without separate
    ''' NonUS or US flags of their own, unlike the two self-employment families above it.
    ''' </summary>
    Private _taxSelfEmploymentVehicle_NonUSList_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentVehicle_NonUSSimpleList_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentVehicle_USList_IsInstantiated As Boolean = False
    Private _taxSelfEmploymentVehicle_USSimpleList_IsInstantiated As Boolean = False
    Private _taxStateFiling_IsInstantiated As Boolean = False
    Private _taxStateFiling_List_IsInstantiated As Boolean = False
    Private _taxStateFiling_SimpleList_IsInstantiated As Boolean = False
    Private _taxThreshold_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxThreshold's only suffix is CaptionHelper. _taxTrip follows because "th" precedes "tr".
    ''' </summary>
    Private _taxThreshold_CaptionHelper_IsInstantiated As Boolean = False
    Private _taxTrip_IsInstantiated As Boolean = False
    Private _taxTrip_CodeGen_IsInstantiated As Boolean = False
    Private _taxTrip_List_IsInstantiated As Boolean = False
    Private _taxType_IsInstantiated As Boolean = False
    Private _taxUnemploymentBenefit_IsInstantiated As Boolean = False
    Private _taxUnemploymentBenefit_List_IsInstantiated As Boolean = False
    Private _taxUnemploymentBenefit_SimpleList_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _taxYear appears only through its two suffixes, AddTaxReturnList and CCHTaxReturnImport,
    ''' with no base _taxYear line.
    ''' </summary>
    Private _taxYear_AddTaxReturnList_IsInstantiated As Boolean = False
    Private _taxYear_CCHTaxReturnImport_IsInstantiated As Boolean = False
    Private _teamHoliday_IsInstantiated As Boolean = False
    Private _teamHoliday_List_IsInstantiated As Boolean = False
    Private _teamLeave_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _teamLeave has Approve and List suffixes. _teamLeaveAllowance, _teamLeaveBlackout and
    ''' _teamLeaveType follow as separate items, ordered A, B, T.
    ''' </summary>
    Private _teamLeave_Approve_IsInstantiated As Boolean = False
    Private _teamLeave_List_IsInstantiated As Boolean = False
    Private _teamLeaveAllowance_IsInstantiated As Boolean = False
    Private _teamLeaveAllowance_Refresh_IsInstantiated As Boolean = False
    Private _teamLeaveBlackout_IsInstantiated As Boolean = False
    Private _teamLeaveType_IsInstantiated As Boolean = False
    Private _teamRole_IsInstantiated As Boolean = False
    Private _template_IsInstantiated As Boolean = False
    Private _templateFile_IsInstantiated As Boolean = False
    Private _templateFragment_IsInstantiated As Boolean = False
    Private _templateSection_IsInstantiated As Boolean = False
    Private _timesheet_IsInstantiated As Boolean = False
    Private _timesheet_List_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _timesheetKPI, like _taxYear, is present only through its suffixes: List, Refresh and
    ''' SummaryList. It sorts after _timesheet_List by the underscore rule.
    ''' </summary>
    Private _timesheetKPI_List_IsInstantiated As Boolean = False
    Private _timesheetKPI_Refresh_IsInstantiated As Boolean = False
    Private _timesheetKPI_SummaryList_IsInstantiated As Boolean = False
    Private _timesheetSubType_IsInstantiated As Boolean = False
    Private _timesheetType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _timeZone follows the timesheet items because "times" precedes "timez". _topData_TaxReturn
    ''' follows it, where "ti" precedes "to".
    ''' </summary>
    Private _timeZone_IsInstantiated As Boolean = False
    Private _topData_TaxReturn_IsInstantiated As Boolean = False
    Private _trafficLight_IsInstantiated As Boolean = False
    ''' <summary>
    ''' "tSJ" compares as "tsj", placing it after _trafficLight ("tr") and before _twoFactorDevice
    ''' ("tw"). _tSJType_Usage is its only suffix.
    ''' </summary>
    Private _tSJType_IsInstantiated As Boolean = False
    Private _tSJType_Usage_IsInstantiated As Boolean = False
    Private _twoFactorDevice_IsInstantiated As Boolean = False
    Private _twoFactorDevice_Overnight_IsInstantiated As Boolean = False
    Private _twoFactorType_IsInstantiated As Boolean = False
    Private _userGroup_IsInstantiated As Boolean = False
    ''' <summary>
    ''' Only the first letter of the item name was lowered, giving "uSState". That compares as
    ''' "usstate" and lands after _userGroup, where "use" precedes "uss".
    ''' </summary>
    Private _uSState_IsInstantiated As Boolean = False
    Private _visaType_IsInstantiated As Boolean = False
    Private _websiteAction_IsInstantiated As Boolean = False
    Private _winScreen_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _winScreen_SortOrder matches the SortOrder suffixes on _questionScreen and _workflowStatus.
    ''' Each is written out for its own item.
    ''' </summary>
    Private _winScreen_SortOrder_IsInstantiated As Boolean = False
    Private _workflowAction_IsInstantiated As Boolean = False
    Private _workflowAction_Refresh_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _workflowAction and _workflowStatus both carry SimpleList. _workflowAction also has Refresh,
    ''' and _workflowStatus also has SortOrder.
    ''' </summary>
    Private _workflowAction_SimpleList_IsInstantiated As Boolean = False
    Private _workflowStatus_IsInstantiated As Boolean = False
    Private _workflowStatus_SimpleList_IsInstantiated As Boolean = False
    Private _workflowStatus_SortOrder_IsInstantiated As Boolean = False
    Private _workflowType_IsInstantiated As Boolean = False
    ''' <summary>
    ''' _workPattern follows the workflow items because "workf" precedes "workp". Since every
    ''' initializer in the block is the constant False, reordering lines would change no value; the
    ''' sort order only helps a reader find a name.
    ''' </summary>
    Private _workPattern_IsInstantiated As Boolean = False
    ''' <summary>
    ''' This is the last flag only because of the sort order. A new flag belongs at its alphabetical
    ''' position, not appended after this line.
    ''' </summary>
    Private _yNAnswer_IsInstantiated As Boolean = False
#End If
    
End Class
End Namespace
