#If CONTROLTYPE <> "WEB" Then
Imports RalnoRo.Reporting
#End If
Imports System.Text
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helper
Imports TELRAREL.Common.Interfaces

Namespace DAL

    Partial Public Class AppDBService

#Region " PRIVATE PROPERTIES "
        ''' <summary>
        ''' Holds a DataTable and starts as Nothing, so any code that reads rows from it must run
        ''' after it has been filled. It is a separate field from the _dBProcData accessor further
        ''' down, and that accessor's flag says nothing about this table.
        ''' </summary>
        Private _dbProcDataData As DataTable
        ''' <summary>
        ''' Starts False, as every Boolean field does in Visual Basic, so an instance reads as not
        ''' initialised until something sets this.
        ''' </summary>
        Private _isInitialised As Boolean
#If False Then ' repeat: the implicit backing fields of the DBConnection, APPNAMESPACE, IsAzure, IsLive... and InfoMessage members declared in AppDBService.Construction.vb and AppDBService.EnvironmentFlags.vb
        ''' <summary>
        ''' Starts as Nothing, so any member call on the connection before it is assigned throws a
        ''' NullReferenceException.
        ''' </summary>
        Private _DBConnection As TELRAREL.Common.DAL.Framework.Connection
        ''' <summary>
        ''' A String field starts as Nothing, not as an empty string. The Visual Basic = operator
        ''' treats Nothing and "" as equal, but calling a String method on this field throws until a
        ''' value is assigned.
        ''' </summary>
        Private _APPNAMESPACE As String
        ''' <summary>
        ''' These three environment flags all start False. Anything that reads them before they are
        ''' set sees a non-Azure, non-live database and server.
        ''' </summary>
        Private _IsAzure As Boolean
        ''' <summary>
        ''' Kept apart from _IsLiveServer, so whether the database is live and whether the server is
        ''' live are two independent values. One can read True while the other still reads False, so
        ''' code must test the flag for the thing it actually cares about.
        ''' </summary>
        Private _IsLiveDatabase As Boolean
        ''' <summary>
        ''' As a Boolean this can never hold Nothing. In Visual Basic, assigning Nothing to it
        ''' stores False, so there is no third, unknown state that callers need to test for.
        ''' </summary>
        Private _IsLiveServer As Boolean
        ''' <summary>
        ''' Starts as Nothing, so Append throws until a StringBuilder instance has been created and
        ''' assigned here.
        ''' </summary>
        Private _InfoMessage As StringBuilder
#End If
#End Region

#Region " SILOS "

        ''' <summary>
        ''' Each accessor below is declared as a pair: a Boolean flag and the API reference it goes
        ''' with. The two start at False and Nothing. They are stored apart, so nothing in the
        ''' declarations keeps them in step, and adding an accessor means adding both fields under
        ''' the same stem. None of these fields is Shared, so every AppDBService instance holds its
        ''' own set of flags and references.
        ''' </summary>
        Private _accountOwnershipType_IsInstantiated As Boolean
        ''' <summary>
        ''' The stem accountOwnershipType is the type name AccountOwnershipType with only its A
        ''' lowered. The reference is typed to the API class in its own Common.DAL.Silos namespace,
        ''' so every pair in this region is declared against a different type.
        ''' </summary>
        Private _accountOwnershipType As Common.DAL.Silos.AccountOwnershipType.API

        Private _address_IsInstantiated As Boolean
        ''' <summary>
        ''' _address, _address_Copy and _address_DeleteOrphans are three separate pairs. Setting
        ''' _address_IsInstantiated does not touch either variant's flag, and each variant has its
        ''' own reference to fill.
        ''' </summary>
        Private _address As Common.DAL.Silos.Address.API

        Private _address_Copy_IsInstantiated As Boolean
        ''' <summary>
        ''' The stem keeps the underscore that is inside the type name Address_Copy. Only the first
        ''' character of the whole type name is lowered, so the Copy part stays capitalised.
        ''' </summary>
        Private _address_Copy As Common.DAL.Silos.Address_Copy.API

        Private _address_DeleteOrphans_IsInstantiated As Boolean
        ''' <summary>
        ''' A variant stem sits directly after its base stem, as Address_DeleteOrphans follows
        ''' Address_Copy under Address. A new variant of an existing type belongs beside that type's
        ''' other pairs so it can be found with them.
        ''' </summary>
        Private _address_DeleteOrphans As Common.DAL.Silos.Address_DeleteOrphans.API

        Private _affiliation_IsInstantiated As Boolean
        ''' <summary>
        ''' Like every reference in this region, _affiliation is a plain Private field without
        ''' ReadOnly. Any part of the partial AppDBService class can replace it at any time, and
        ''' whatever code does so decides whether the matching flag changes too.
        ''' </summary>
        Private _affiliation As Common.DAL.Silos.Affiliation.API

        Private _bankAccountType_IsInstantiated As Boolean
        Private _bankAccountType As Common.DAL.Silos.BankAccountType.API

        Private _benefitType_IsInstantiated As Boolean
        ''' <summary>
        ''' Private limits access to AppDBService. Because the class is Partial, that access covers
        ''' every file that declares part of it, since all partial declarations compile into one
        ''' type that shares these fields.
        ''' </summary>
        Private _benefitType As Common.DAL.Silos.BenefitType.API

        Private _businessActivity_IsInstantiated As Boolean
        ''' <summary>
        ''' BusinessActivity and BusinessActivityArea share a prefix but are two whole stems. No
        ''' underscore joins Activity and Area, so _businessActivityArea is not a variant and its
        ''' flag has no link to _businessActivity_IsInstantiated.
        ''' </summary>
        Private _businessActivity As Common.DAL.Silos.BusinessActivity.API

        Private _businessActivityArea_IsInstantiated As Boolean
        Private _businessActivityArea As Common.DAL.Silos.BusinessActivityArea.API

        Private _calendarYear_IsInstantiated As Boolean
        ''' <summary>
        ''' Two tests can tell whether this accessor exists: the flag, or an Is Nothing check on the
        ''' reference. They agree only while every write sets both fields, so choose one test and
        ''' use it the same way throughout the class.
        ''' </summary>
        Private _calendarYear As Common.DAL.Silos.CalendarYear.API

        Private _canadianTFSAType_IsInstantiated As Boolean
        ''' <summary>
        ''' CanadianTFSAType becomes canadianTFSAType. The capital run TFSA in the middle of the
        ''' name is untouched, because the rule lowers only the first character of the type name.
        ''' </summary>
        Private _canadianTFSAType As Common.DAL.Silos.CanadianTFSAType.API

        ''' <summary>
        ''' Field names take the API type name with only its first letter lowered and an underscore
        ''' in front. For example, CCHClientExportLog gives _cCHClientExportLog, DBUser gives
        ''' _dBUser and USState gives _uSState. The flag adds _IsInstantiated to that same stem, so
        ''' keep this exact form when adding a pair, or the flag and reference names will not match.
        ''' </summary>
        Private _cCHClientExportLog_IsInstantiated As Boolean
        ''' <summary>
        ''' The stem begins with cCH, not cch, so a search for the all-lowercase form of the type
        ''' name will miss it. Searching for _cCH finds every pair in this CCH group.
        ''' </summary>
        Private _cCHClientExportLog As Common.DAL.Silos.CCHClientExportLog.API

        Private _cCHClientExportLog_EmailNotificationList_IsInstantiated As Boolean
        ''' <summary>
        ''' The stem carries both underscores of CCHClientExportLog_EmailNotificationList, so a
        ''' variant of a variant is still one flat pair. Nothing in the declaration ties it to the
        ''' _cCHClientExportLog pair above.
        ''' </summary>
        Private _cCHClientExportLog_EmailNotificationList As Common.DAL.Silos.CCHClientExportLog_EmailNotificationList.API

        Private _cCHClientExportLog_Failure_IsInstantiated As Boolean
        ''' <summary>
        ''' _Failure here and _Sent two pairs below are sibling variants of the same base name. Each
        ''' has its own flag, so having created one says nothing about the other.
        ''' </summary>
        Private _cCHClientExportLog_Failure As Common.DAL.Silos.CCHClientExportLog_Failure.API

        Private _cCHClientExportLog_NotificationEmailSent_IsInstantiated As Boolean
        Private _cCHClientExportLog_NotificationEmailSent As Common.DAL.Silos.CCHClientExportLog_NotificationEmailSent.API

        Private _cCHClientExportLog_Sent_IsInstantiated As Boolean
        Private _cCHClientExportLog_Sent As Common.DAL.Silos.CCHClientExportLog_Sent.API

        Private _cCHClientExportStatus_IsInstantiated As Boolean
        ''' <summary>
        ''' CCHClientExportStatus, CCHExportStatus and CCHImportStatus are three distinct stems with
        ''' no underscore between them. They are declared against three different API types and
        ''' share no flag, even though their names overlap.
        ''' </summary>
        Private _cCHClientExportStatus As Common.DAL.Silos.CCHClientExportStatus.API

        Private _cCHClientMigration_IsInstantiated As Boolean
        Private _cCHClientMigration As Common.DAL.Silos.CCHClientMigration.API

        Private _cCHExportStatus_IsInstantiated As Boolean
        Private _cCHExportStatus As Common.DAL.Silos.CCHExportStatus.API

        Private _cCHImportStatus_IsInstantiated As Boolean
        Private _cCHImportStatus As Common.DAL.Silos.CCHImportStatus.API

        Private _cCHProjectMigration_IsInstantiated As Boolean
        ''' <summary>
        ''' CCHProjectMigration and CCHClientMigration, declared above, are unrelated stems. Each
        ''' has its own flag, and the shared Migration ending does not make one a variant of the
        ''' other.
        ''' </summary>
        Private _cCHProjectMigration As Common.DAL.Silos.CCHProjectMigration.API

        Private _cCHTaxReturnExportLog_IsInstantiated As Boolean
        ''' <summary>
        ''' The CCHTaxReturnExportLog group repeats the CCHClientExportLog layout with the same four
        ''' suffixes: _EmailNotificationList, _Failure, _NotificationEmailSent and _Sent. Each is
        ''' again a separate pair, so adding a suffix to one group does not add it to the other.
        ''' </summary>
        Private _cCHTaxReturnExportLog As Common.DAL.Silos.CCHTaxReturnExportLog.API

        Private _cCHTaxReturnExportLog_EmailNotificationList_IsInstantiated As Boolean
        Private _cCHTaxReturnExportLog_EmailNotificationList As Common.DAL.Silos.CCHTaxReturnExportLog_EmailNotificationList.API

        Private _cCHTaxReturnExportLog_Failure_IsInstantiated As Boolean
        Private _cCHTaxReturnExportLog_Failure As Common.DAL.Silos.CCHTaxReturnExportLog_Failure.API

        Private _cCHTaxReturnExportLog_NotificationEmailSent_IsInstantiated As Boolean
        Private _cCHTaxReturnExportLog_NotificationEmailSent As Common.DAL.Silos.CCHTaxReturnExportLog_NotificationEmailSent.API

        Private _cCHTaxReturnExportLog_Sent_IsInstantiated As Boolean
        Private _cCHTaxReturnExportLog_Sent As Common.DAL.Silos.CCHTaxReturnExportLog_Sent.API

        Private _cCHTaxReturnField_IsInstantiated As Boolean
        Private _cCHTaxReturnField As Common.DAL.Silos.CCHTaxReturnField.API

        Private _cCHTaxReturnImport_IsInstantiated As Boolean
        ''' <summary>
        ''' CCHTaxReturnImport and CCHTaxReturnImportLog differ only by the trailing Log, yet they
        ''' are unrelated stems. The Log stem has four variants of its own, while CCHTaxReturnImport
        ''' has none in this region.
        ''' </summary>
        Private _cCHTaxReturnImport As Common.DAL.Silos.CCHTaxReturnImport.API

        Private _cCHTaxReturnImportLog_IsInstantiated As Boolean
        Private _cCHTaxReturnImportLog As Common.DAL.Silos.CCHTaxReturnImportLog.API

        Private _cCHTaxReturnImportLog_Failure_IsInstantiated As Boolean
        Private _cCHTaxReturnImportLog_Failure As Common.DAL.Silos.CCHTaxReturnImportLog_Failure.API

        Private _cCHTaxReturnImportLog_HasTaxReturn_IsInstantiated As Boolean
        Private _cCHTaxReturnImportLog_HasTaxReturn As Common.DAL.Silos.CCHTaxReturnImportLog_HasTaxReturn.API

        Private _cCHTaxReturnImportLog_IsSuppressed_IsInstantiated As Boolean
        ''' <summary>
        ''' _IsSuppressed and the _Suppressed pair just below are two stems that differ only by the
        ''' Is prefix. Both flags are Boolean, so using one flag where the other was meant still
        ''' compiles and silently reads or sets the wrong pair.
        ''' </summary>
        Private _cCHTaxReturnImportLog_IsSuppressed As Common.DAL.Silos.CCHTaxReturnImportLog_IsSuppressed.API

        Private _cCHTaxReturnImportLog_Suppressed_IsInstantiated As Boolean
        Private _cCHTaxReturnImportLog_Suppressed As Common.DAL.Silos.CCHTaxReturnImportLog_Suppressed.API

        Private _cCHTaxReturnWorksheetSection_IsInstantiated As Boolean
        Private _cCHTaxReturnWorksheetSection As Common.DAL.Silos.CCHTaxReturnWorksheetSection.API

        Private _changeLog_IsInstantiated As Boolean
        ''' <summary>
        ''' _changeLog, _changeLog_List and _changeLog_ReportList are three separate pairs. They are
        ''' followed by _changeLogType, which is a stem of its own because no underscore follows
        ''' ChangeLog in its type name.
        ''' </summary>
        Private _changeLog As Common.DAL.Silos.ChangeLog.API

        Private _changeLog_List_IsInstantiated As Boolean
        Private _changeLog_List As Common.DAL.Silos.ChangeLog_List.API

        Private _changeLog_ReportList_IsInstantiated As Boolean
        Private _changeLog_ReportList As Common.DAL.Silos.ChangeLog_ReportList.API

        Private _changeLogType_IsInstantiated As Boolean
        Private _changeLogType As Common.DAL.Silos.ChangeLogType.API

        Private _client_IsInstantiated As Boolean
        ''' <summary>
        ''' _client is the base of a group of eleven underscore variants, from _client_CCHExport to
        ''' _client_WebSignUp. Each variant keeps its own flag and reference, and none is set by
        ''' setting this pair.
        ''' </summary>
        Private _client As Common.DAL.Silos.Client.API

        Private _client_CCHExport_IsInstantiated As Boolean
        Private _client_CCHExport As Common.DAL.Silos.Client_CCHExport.API

        Private _client_List_IsInstantiated As Boolean
        Private _client_List As Common.DAL.Silos.Client_List.API

        Private _client_ProjectEfficienyList_IsInstantiated As Boolean
        ''' <summary>
        ''' The stem copies the type name letter for letter, including the letters Efficieny. Code
        ''' that reaches this pair must use that exact spelling, and a search for the usual spelling
        ''' of the word will not find it.
        ''' </summary>
        Private _client_ProjectEfficienyList As Common.DAL.Silos.Client_ProjectEfficienyList.API

        Private _client_ReadyToSendToCCH_IsInstantiated As Boolean
        ''' <summary>
        ''' Here CCH ends the name instead of starting it, so it keeps all three capitals. Only the
        ''' leading C of Client is lowered, which gives client_ReadyToSendToCCH.
        ''' </summary>
        Private _client_ReadyToSendToCCH As Common.DAL.Silos.Client_ReadyToSendToCCH.API

        Private _client_Search_IsInstantiated As Boolean
        Private _client_Search As Common.DAL.Silos.Client_Search.API

        Private _client_TaxReturnReminderList_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturnReminderList and TaxReturnReminderSentDateTime, the pair below, are two Client
        ''' variants with the same opening words. They are separate pairs, so building the list
        ''' accessor does not build the sent-date one.
        ''' </summary>
        Private _client_TaxReturnReminderList As Common.DAL.Silos.Client_TaxReturnReminderList.API

        Private _client_TaxReturnReminderSentDateTime_IsInstantiated As Boolean
        Private _client_TaxReturnReminderSentDateTime As Common.DAL.Silos.Client_TaxReturnReminderSentDateTime.API

        Private _client_TeamMember_IsInstantiated As Boolean
        ''' <summary>
        ''' _client_TeamMember and _client_TeamMemberList differ only by the List ending and are
        ''' unrelated pairs. The same TeamMember and TeamMemberList split appears again in the
        ''' DBUser group.
        ''' </summary>
        Private _client_TeamMember As Common.DAL.Silos.Client_TeamMember.API

        Private _client_TeamMemberList_IsInstantiated As Boolean
        Private _client_TeamMemberList As Common.DAL.Silos.Client_TeamMemberList.API

        Private _client_UpdateName_IsInstantiated As Boolean
        ''' <summary>
        ''' Client_UpdateName has a twin, TaxReturn_UpdateName, further down. The two are different
        ''' stems under different prefixes and share nothing in these declarations.
        ''' </summary>
        Private _client_UpdateName As Common.DAL.Silos.Client_UpdateName.API

        Private _client_WebSignUp_IsInstantiated As Boolean
        Private _client_WebSignUp As Common.DAL.Silos.Client_WebSignUp.API

        Private _clientExtensionType_IsInstantiated As Boolean
        ''' <summary>
        ''' ClientExtensionType starts a new stem rather than a Client variant, because no
        ''' underscore follows Client. It has two variants of its own, _ByProjectID and _List.
        ''' </summary>
        Private _clientExtensionType As Common.DAL.Silos.ClientExtensionType.API

        Private _clientExtensionType_ByProjectID_IsInstantiated As Boolean
        ''' <summary>
        ''' ByProjectID keeps ID in capitals. Only the first letter of the whole type name, the C of
        ''' ClientExtensionType, is lowered.
        ''' </summary>
        Private _clientExtensionType_ByProjectID As Common.DAL.Silos.ClientExtensionType_ByProjectID.API

        Private _clientExtensionType_List_IsInstantiated As Boolean
        Private _clientExtensionType_List As Common.DAL.Silos.ClientExtensionType_List.API

        Private _clientPrice_IsInstantiated As Boolean
        ''' <summary>
        ''' ClientPrice has _Insert, _List and _PrevYear variants. ProjectPrice further down has
        ''' only _Insert, so the two price groups are not mirror images.
        ''' </summary>
        Private _clientPrice As Common.DAL.Silos.ClientPrice.API

        Private _clientPrice_Insert_IsInstantiated As Boolean
        Private _clientPrice_Insert As Common.DAL.Silos.ClientPrice_Insert.API

        Private _clientPrice_List_IsInstantiated As Boolean
        Private _clientPrice_List As Common.DAL.Silos.ClientPrice_List.API

        Private _clientPrice_PrevYear_IsInstantiated As Boolean
        Private _clientPrice_PrevYear As Common.DAL.Silos.ClientPrice_PrevYear.API

        Private _clientStatus_IsInstantiated As Boolean
        Private _clientStatus As Common.DAL.Silos.ClientStatus.API

        Private _companyFamilyPercent_IsInstantiated As Boolean
        Private _companyFamilyPercent As Common.DAL.Silos.CompanyFamilyPercent.API

        Private _compensationType_IsInstantiated As Boolean
        Private _compensationType As Common.DAL.Silos.CompensationType.API

        Private _config_IsInstantiated As Boolean
        ''' <summary>
        ''' _config is the base of twenty underscore variants, from
        ''' _config_AzureLevelElevatedDateTime to _config_WebStatus. Each is its own pair with its
        ''' own flag.
        ''' </summary>
        Private _config As Common.DAL.Silos.Config.API

        Private _config_AzureLevelElevatedDateTime_IsInstantiated As Boolean
        Private _config_AzureLevelElevatedDateTime As Common.DAL.Silos.Config_AzureLevelElevatedDateTime.API

        Private _config_CCHLoginFailure_IsInstantiated As Boolean
        ''' <summary>
        ''' Config_CCHLoginFailure keeps CCH in capitals because the lowered letter is the C of
        ''' Config. Compare _cCHClientExportLog, where CCH begins the type name and so loses its
        ''' first capital.
        ''' </summary>
        Private _config_CCHLoginFailure As Common.DAL.Silos.Config_CCHLoginFailure.API

        Private _config_ClearSecurityRefresh_IsInstantiated As Boolean
        ''' <summary>
        ''' Config_ClearSecurityRefresh and Config_IsSecurityRefresh further down are two separate
        ''' pairs. Both also differ from DBUserRoleSecurity_Refresh, which belongs to another group.
        ''' </summary>
        Private _config_ClearSecurityRefresh As Common.DAL.Silos.Config_ClearSecurityRefresh.API

        Private _config_Deployment_IsInstantiated As Boolean
        Private _config_Deployment As Common.DAL.Silos.Config_Deployment.API

        Private _config_EngagementLetter_IsInstantiated As Boolean
        ''' <summary>
        ''' Config_EngagementLetter is a Config variant, not part of the EngagementLetter group
        ''' further down. The two stems have different prefixes, different types and different
        ''' flags.
        ''' </summary>
        Private _config_EngagementLetter As Common.DAL.Silos.Config_EngagementLetter.API

        Private _config_HelpTextUpdate_IsInstantiated As Boolean
        Private _config_HelpTextUpdate As Common.DAL.Silos.Config_HelpTextUpdate.API

        Private _config_IsDataSubmissionReportRequired_IsInstantiated As Boolean
        ''' <summary>
        ''' Config_IsDataSubmissionReportRequired and TaxReturn_DataSubmissionReportRequired use
        ''' similar words but are separate pairs declared against separate types.
        ''' </summary>
        Private _config_IsDataSubmissionReportRequired As Common.DAL.Silos.Config_IsDataSubmissionReportRequired.API

        Private _config_IsEngagementLetterTermsEmailRequired_IsInstantiated As Boolean
        ''' <summary>
        ''' Config_IsEngagementLetterTermsEmailRequired and EngagementLetter_IsTermsEmailRequired
        ''' are separate pairs. Creating the Config one leaves
        ''' _engagementLetter_IsTermsEmailRequired_IsInstantiated at False.
        ''' </summary>
        Private _config_IsEngagementLetterTermsEmailRequired As Common.DAL.Silos.Config_IsEngagementLetterTermsEmailRequired.API

        Private _config_IsSecurityRefresh_IsInstantiated As Boolean
        Private _config_IsSecurityRefresh As Common.DAL.Silos.Config_IsSecurityRefresh.API

        Private _config_IsTaxReturnConfirmNotification_IsInstantiated As Boolean
        ''' <summary>
        ''' This Config flag and the TaxReturn_IsConfirmNotification flag further down are separate.
        ''' The same holds for the next pair and TaxReturn_IsConsentEmailRequired: matching words
        ''' across groups never means a shared flag.
        ''' </summary>
        Private _config_IsTaxReturnConfirmNotification As Common.DAL.Silos.Config_IsTaxReturnConfirmNotification.API

        Private _config_IsTaxReturnConsentEmailRequired_IsInstantiated As Boolean
        Private _config_IsTaxReturnConsentEmailRequired As Common.DAL.Silos.Config_IsTaxReturnConsentEmailRequired.API

        Private _config_IsWebsiteActionNotification_IsInstantiated As Boolean
        ''' <summary>
        ''' Config_IsWebsiteActionNotification is a Config variant. The WebsiteAction pair near the
        ''' end of the region is a standalone stem with its own flag.
        ''' </summary>
        Private _config_IsWebsiteActionNotification As Common.DAL.Silos.Config_IsWebsiteActionNotification.API

        Private _config_MainStatus_IsInstantiated As Boolean
        ''' <summary>
        ''' MainStatus and the WebStatus pair further down are two Config variants with separate
        ''' flags. Neither one is set as a result of setting the other.
        ''' </summary>
        Private _config_MainStatus As Common.DAL.Silos.Config_MainStatus.API

        Private _config_MaskData_IsInstantiated As Boolean
        Private _config_MaskData As Common.DAL.Silos.Config_MaskData.API

        Private _config_ReSetIsDeploymentInProgress_IsInstantiated As Boolean
        ''' <summary>
        ''' ReSet keeps its capital S in the stem config_ReSetIsDeploymentInProgress, because
        ''' lowering touches only the first letter of the type name. The pair is separate from the
        ''' Set pair just below it.
        ''' </summary>
        Private _config_ReSetIsDeploymentInProgress As Common.DAL.Silos.Config_ReSetIsDeploymentInProgress.API

        Private _config_SetIsDeploymentInProgress_IsInstantiated As Boolean
        ''' <summary>
        ''' Set and ReSet are two pairs with two flags. On one instance either, both or neither may
        ''' be created, and nothing in these fields makes one come before the other.
        ''' </summary>
        Private _config_SetIsDeploymentInProgress As Common.DAL.Silos.Config_SetIsDeploymentInProgress.API

        Private _config_SMSAlertRecipientList_IsInstantiated As Boolean
        Private _config_SMSAlertRecipientList As Common.DAL.Silos.Config_SMSAlertRecipientList.API

        Private _config_UpdateScript_IsInstantiated As Boolean
        ''' <summary>
        ''' Config_UpdateScript and RemoteServer_UpdateScript further down share a suffix but belong
        ''' to different bases. They are separate pairs.
        ''' </summary>
        Private _config_UpdateScript As Common.DAL.Silos.Config_UpdateScript.API

        Private _config_WebCaptionUpdate_IsInstantiated As Boolean
        ''' <summary>
        ''' WebCaptionUpdate and HelpTextUpdate above are separate Config variants. Each Update name
        ''' has its own flag and its own reference type.
        ''' </summary>
        Private _config_WebCaptionUpdate As Common.DAL.Silos.Config_WebCaptionUpdate.API

        Private _config_WebStatus_IsInstantiated As Boolean
        Private _config_WebStatus As Common.DAL.Silos.Config_WebStatus.API

        Private _costCentre_IsInstantiated As Boolean
        Private _costCentre As Common.DAL.Silos.CostCentre.API

        Private _country_IsInstantiated As Boolean
        Private _country As Common.DAL.Silos.Country.API

        Private _country_PhoneCode_IsInstantiated As Boolean
        ''' <summary>
        ''' Country_PhoneCode is a Country variant with its own flag, so the _country pair and this
        ''' one are created independently.
        ''' </summary>
        Private _country_PhoneCode As Common.DAL.Silos.Country_PhoneCode.API

        Private _currency_IsInstantiated As Boolean
        Private _currency As Common.DAL.Silos.Currency.API

        Private _currencySeries_IsInstantiated As Boolean
        ''' <summary>
        ''' CurrencySeries is its own stem, not a Currency variant, because no underscore joins the
        ''' two words. Its flag and _currency_IsInstantiated are unrelated.
        ''' </summary>
        Private _currencySeries As Common.DAL.Silos.CurrencySeries.API

        Private _currentVersion_IsInstantiated As Boolean
        Private _currentVersion As Common.DAL.Silos.CurrentVersion.API

        Private _databaseBackup_IsInstantiated As Boolean
        ''' <summary>
        ''' DatabaseBackup lowers to databaseBackup. By contrast, DBChangeLogKey two pairs below
        ''' lowers to dBChangeLogKey, because the rule lowers one character, not a whole leading
        ''' word or acronym.
        ''' </summary>
        Private _databaseBackup As Common.DAL.Silos.DatabaseBackup.API

        Private _dayOfWeek_IsInstantiated As Boolean
        ''' <summary>
        ''' The type is written with its Common.DAL.Silos path, so DayOfWeek is looked up inside
        ''' that namespace and not taken as another type of the same short name. TimeZone, EventLog
        ''' and Sex below are qualified the same way.
        ''' </summary>
        Private _dayOfWeek As Common.DAL.Silos.DayOfWeek.API

        Private _dBChangeLogKey_IsInstantiated As Boolean
        Private _dBChangeLogKey As Common.DAL.Silos.DBChangeLogKey.API

        Private _dBFragmentField_IsInstantiated As Boolean
        ''' <summary>
        ''' DBFragmentField, Fragment and TemplateFragment are three unrelated stems. Each has its
        ''' own flag, and the shared word Fragment links none of them.
        ''' </summary>
        Private _dBFragmentField As Common.DAL.Silos.DBFragmentField.API

        Private _dBMenuSection_IsInstantiated As Boolean
        Private _dBMenuSection As Common.DAL.Silos.DBMenuSection.API

        ''' <summary>
        ''' This is the accessor pair for the DBProcData type. The DataTable in _dbProcDataData is a
        ''' different field, and this flag does not track it.
        ''' </summary>
        Private _dBProcData_IsInstantiated As Boolean
        ''' <summary>
        ''' Mind the capital B: _dBProcData is this pair's reference, and _dbProcDataData with a
        ''' lowercase b is the DataTable. Visual Basic identifiers ignore case, so the two names
        ''' stay distinct only because of the extra Data ending.
        ''' </summary>
        Private _dBProcData As Common.DAL.Silos.DBProcData.API

        Private _dBSchedule_IsInstantiated As Boolean
        ''' <summary>
        ''' DBSchedule, DBScheduleJob, DBScheduleJobTable and DBScheduler are four separate stems
        ''' whose names nest inside one another. Only names joined by an underscore, such as
        ''' DBSchedule_Cancel, are variants of a stem.
        ''' </summary>
        Private _dBSchedule As Common.DAL.Silos.DBSchedule.API

        Private _dBSchedule_Cancel_IsInstantiated As Boolean
        Private _dBSchedule_Cancel As Common.DAL.Silos.DBSchedule_Cancel.API

        Private _dBSchedule_Immediate_IsInstantiated As Boolean
        Private _dBSchedule_Immediate As Common.DAL.Silos.DBSchedule_Immediate.API

        Private _dBScheduleJob_IsInstantiated As Boolean
        Private _dBScheduleJob As Common.DAL.Silos.DBScheduleJob.API

        Private _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated As Boolean
        ''' <summary>
        ''' ClearBlockedUntilDateTime, IsBlackOutTime, Reset and TaskList are the four DBScheduleJob
        ''' variants, each a separate pair. None of their flags follows from
        ''' _dBScheduleJob_IsInstantiated.
        ''' </summary>
        Private _dBScheduleJob_ClearBlockedUntilDateTime As Common.DAL.Silos.DBScheduleJob_ClearBlockedUntilDateTime.API

        Private _dBScheduleJob_IsBlackOutTime_IsInstantiated As Boolean
        Private _dBScheduleJob_IsBlackOutTime As Common.DAL.Silos.DBScheduleJob_IsBlackOutTime.API

        Private _dBScheduleJob_Reset_IsInstantiated As Boolean
        ''' <summary>
        ''' This Reset has a lowercase s, unlike Config_ReSetIsDeploymentInProgress. Visual Basic
        ''' ignores case in identifiers, but keeping the stem spelled exactly like its type name is
        ''' what lets the two be matched by eye.
        ''' </summary>
        Private _dBScheduleJob_Reset As Common.DAL.Silos.DBScheduleJob_Reset.API

        Private _dBScheduleJob_TaskList_IsInstantiated As Boolean
        Private _dBScheduleJob_TaskList As Common.DAL.Silos.DBScheduleJob_TaskList.API

        Private _dBScheduleJobTable_IsInstantiated As Boolean
        Private _dBScheduleJobTable As Common.DAL.Silos.DBScheduleJobTable.API

        Private _dBScheduler_IsInstantiated As Boolean
        Private _dBScheduler As Common.DAL.Silos.DBScheduler.API

        Private _dBScheduler_List_IsInstantiated As Boolean
        ''' <summary>
        ''' DBScheduler_List is the only DBScheduler variant here. It is separate from the
        ''' DBSchedule pairs above, whose name lacks the final r.
        ''' </summary>
        Private _dBScheduler_List As Common.DAL.Silos.DBScheduler_List.API

        Private _dBScreen_IsInstantiated As Boolean
        ''' <summary>
        ''' DBScreen and DBScreenControl are two stems without an underscore link. WinScreen and
        ''' QuestionScreen further down are separate stems again.
        ''' </summary>
        Private _dBScreen As Common.DAL.Silos.DBScreen.API

        Private _dBScreenControl_IsInstantiated As Boolean
        Private _dBScreenControl As Common.DAL.Silos.DBScreenControl.API

        Private _dBSecurityGroup_IsInstantiated As Boolean
        ''' <summary>
        ''' DBSecurityGroup, ParentUserGroup and UserGroup share the word Group but are three
        ''' unrelated stems with three flags.
        ''' </summary>
        Private _dBSecurityGroup As Common.DAL.Silos.DBSecurityGroup.API

        Private _dBUser_IsInstantiated As Boolean
        ''' <summary>
        ''' _dBUser is the base of 34 underscore variants, from _dBUser_AdminPasswordResetRequest to
        ''' _dBUser_WebEmailVerify. DBUserPassword and the DBUserRole stems that follow are not
        ''' among them, because no underscore follows DBUser in their names.
        ''' </summary>
        Private _dBUser As Common.DAL.Silos.DBUser.API

        Private _dBUser_AdminPasswordResetRequest_IsInstantiated As Boolean
        ''' <summary>
        ''' AdminPasswordResetRequest, PasswordResetRequest and PasswordResetRequestAll are three
        ''' DBUser variants with overlapping names. Each has its own flag and its own API type.
        ''' </summary>
        Private _dBUser_AdminPasswordResetRequest As Common.DAL.Silos.DBUser_AdminPasswordResetRequest.API

        Private _dBUser_BlockSQLAccess_IsInstantiated As Boolean
        ''' <summary>
        ''' DBUser_BlockSQLAccess is a DBUser variant. The SQLAccess pair further down is a
        ''' standalone stem, and the two share no flag.
        ''' </summary>
        Private _dBUser_BlockSQLAccess As Common.DAL.Silos.DBUser_BlockSQLAccess.API

        Private _dBUser_ByUserName_IsInstantiated As Boolean
        Private _dBUser_ByUserName As Common.DAL.Silos.DBUser_ByUserName.API

        Private _dBUser_CheckPassword_IsInstantiated As Boolean
        Private _dBUser_CheckPassword As Common.DAL.Silos.DBUser_CheckPassword.API

        Private _dBUser_ClearPasswordReset_IsInstantiated As Boolean
        Private _dBUser_ClearPasswordReset As Common.DAL.Silos.DBUser_ClearPasswordReset.API

        Private _dBUser_DALSecurity_IsInstantiated As Boolean
        ''' <summary>
        ''' The stem keeps DAL in capitals, giving dBUser_DALSecurity, because only the D of DBUser
        ''' at the very start of the type name is lowered.
        ''' </summary>
        Private _dBUser_DALSecurity As Common.DAL.Silos.DBUser_DALSecurity.API

        Private _dBUser_DeleteIsNotVerified_IsInstantiated As Boolean
        ''' <summary>
        ''' DeleteIsNotVerified and the Verified pair further down are separate DBUser variants.
        ''' Creating one leaves the other's flag at False.
        ''' </summary>
        Private _dBUser_DeleteIsNotVerified As Common.DAL.Silos.DBUser_DeleteIsNotVerified.API

        Private _dBUser_ForcedLogOut_IsInstantiated As Boolean
        ''' <summary>
        ''' ForcedLogOut and ForcedLogOutDateTime differ only by the DateTime ending. They are two
        ''' pairs that are filled independently.
        ''' </summary>
        Private _dBUser_ForcedLogOut As Common.DAL.Silos.DBUser_ForcedLogOut.API

        Private _dBUser_ForcedLogOutDateTime_IsInstantiated As Boolean
        Private _dBUser_ForcedLogOutDateTime As Common.DAL.Silos.DBUser_ForcedLogOutDateTime.API

        Private _dBUser_Internal_IsInstantiated As Boolean
        Private _dBUser_Internal As Common.DAL.Silos.DBUser_Internal.API

        Private _dBUser_IsAllPasswordResetEmailPending_IsInstantiated As Boolean
        ''' <summary>
        ''' Three Is...EmailPending pairs sit side by side here. Their names echo three ...Sent
        ''' pairs later in the group: PasswordResetEmailSent, TwoFactorAuthenticatorEmailSent and
        ''' VerifyEmailSent. All six flags are separate.
        ''' </summary>
        Private _dBUser_IsAllPasswordResetEmailPending As Common.DAL.Silos.DBUser_IsAllPasswordResetEmailPending.API

        Private _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated As Boolean
        Private _dBUser_IsTwoFactorAuthenticatorEmailPending As Common.DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API

        Private _dBUser_IsVerifyEmailPending_IsInstantiated As Boolean
        Private _dBUser_IsVerifyEmailPending As Common.DAL.Silos.DBUser_IsVerifyEmailPending.API

        Private _dBUser_List_IsInstantiated As Boolean
        ''' <summary>
        ''' DBUser_List and DBUser_SimpleList further down are two pairs. The List and SimpleList
        ''' split recurs in many groups, and in each group the two are never one field.
        ''' </summary>
        Private _dBUser_List As Common.DAL.Silos.DBUser_List.API

        Private _dBUser_Options_IsInstantiated As Boolean
        Private _dBUser_Options As Common.DAL.Silos.DBUser_Options.API

        Private _dBUser_PasswordResetEmailSent_IsInstantiated As Boolean
        Private _dBUser_PasswordResetEmailSent As Common.DAL.Silos.DBUser_PasswordResetEmailSent.API

        Private _dBUser_PasswordResetRequest_IsInstantiated As Boolean
        Private _dBUser_PasswordResetRequest As Common.DAL.Silos.DBUser_PasswordResetRequest.API

        Private _dBUser_PasswordResetRequestAll_IsInstantiated As Boolean
        Private _dBUser_PasswordResetRequestAll As Common.DAL.Silos.DBUser_PasswordResetRequestAll.API

        Private _dBUser_Search_IsInstantiated As Boolean
        Private _dBUser_Search As Common.DAL.Silos.DBUser_Search.API

        Private _dBUser_SimpleList_IsInstantiated As Boolean
        Private _dBUser_SimpleList As Common.DAL.Silos.DBUser_SimpleList.API

        Private _dBUser_SqlLoginAgentPassword_IsInstantiated As Boolean
        ''' <summary>
        ''' SqlLoginAgentPassword and the next pair, SQLServerList, spell SQL in different cases.
        ''' Visual Basic ignores case in identifiers, so the stems are told apart only by the words
        ''' after SQL.
        ''' </summary>
        Private _dBUser_SqlLoginAgentPassword As Common.DAL.Silos.DBUser_SqlLoginAgentPassword.API

        Private _dBUser_SQLServerList_IsInstantiated As Boolean
        Private _dBUser_SQLServerList As Common.DAL.Silos.DBUser_SQLServerList.API

        Private _dBUser_TeamMember_IsInstantiated As Boolean
        Private _dBUser_TeamMember As Common.DAL.Silos.DBUser_TeamMember.API

        Private _dBUser_TeamMemberList_IsInstantiated As Boolean
        Private _dBUser_TeamMemberList As Common.DAL.Silos.DBUser_TeamMemberList.API

        Private _dBUser_TeamRole_IsInstantiated As Boolean
        ''' <summary>
        ''' DBUser_TeamRole, DBUserTeamRole and TeamRole are three separate stems. The first is a
        ''' DBUser variant, the second a stem without the underscore, and the third a standalone
        ''' stem near the end.
        ''' </summary>
        Private _dBUser_TeamRole As Common.DAL.Silos.DBUser_TeamRole.API

        Private _dBUser_TwoFactorAccessCode_IsInstantiated As Boolean
        ''' <summary>
        ''' TwoFactorAccessCode and TwoFactorAccessCodeRequest are separate DBUser variants. The
        ''' TwoFactorDevice and TwoFactorType stems near the end are unrelated to both.
        ''' </summary>
        Private _dBUser_TwoFactorAccessCode As Common.DAL.Silos.DBUser_TwoFactorAccessCode.API

        Private _dBUser_TwoFactorAccessCodeRequest_IsInstantiated As Boolean
        Private _dBUser_TwoFactorAccessCodeRequest As Common.DAL.Silos.DBUser_TwoFactorAccessCodeRequest.API

        Private _dBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated As Boolean
        Private _dBUser_TwoFactorAuthenticatorEmailSent As Common.DAL.Silos.DBUser_TwoFactorAuthenticatorEmailSent.API

        Private _dBUser_TwoFactorAuthenticatorRequest_IsInstantiated As Boolean
        ''' <summary>
        ''' TwoFactorAuthenticatorRequest and TwoFactorAuthenticatorEmailSent above complete the
        ''' TwoFactorAuthenticator names in this group. With IsTwoFactorAuthenticatorEmailPending,
        ''' that makes three separate flags.
        ''' </summary>
        Private _dBUser_TwoFactorAuthenticatorRequest As Common.DAL.Silos.DBUser_TwoFactorAuthenticatorRequest.API

        Private _dBUser_ValidateCode_IsInstantiated As Boolean
        Private _dBUser_ValidateCode As Common.DAL.Silos.DBUser_ValidateCode.API

        Private _dBUser_Verified_IsInstantiated As Boolean
        Private _dBUser_Verified As Common.DAL.Silos.DBUser_Verified.API

        Private _dBUser_VerifyEmailSent_IsInstantiated As Boolean
        Private _dBUser_VerifyEmailSent As Common.DAL.Silos.DBUser_VerifyEmailSent.API

        Private _dBUser_VerifyRequest_IsInstantiated As Boolean
        Private _dBUser_VerifyRequest As Common.DAL.Silos.DBUser_VerifyRequest.API

        Private _dBUser_WebEmailVerify_IsInstantiated As Boolean
        Private _dBUser_WebEmailVerify As Common.DAL.Silos.DBUser_WebEmailVerify.API

        Private _dBUserPassword_IsInstantiated As Boolean
        ''' <summary>
        ''' DBUserPassword starts a stem with one variant, _IsCurrent. It is not a DBUser variant,
        ''' and DBUser_CheckPassword above is a different pair.
        ''' </summary>
        Private _dBUserPassword As Common.DAL.Silos.DBUserPassword.API

        Private _dBUserPassword_IsCurrent_IsInstantiated As Boolean
        Private _dBUserPassword_IsCurrent As Common.DAL.Silos.DBUserPassword_IsCurrent.API

        Private _dBUserPermission_IsInstantiated As Boolean
        ''' <summary>
        ''' DBUserPermission is a single stem. The Permissions, Permissions_Web and PermissionType
        ''' pairs further down are three other stems.
        ''' </summary>
        Private _dBUserPermission As Common.DAL.Silos.DBUserPermission.API

        Private _dBUserRole_IsInstantiated As Boolean
        Private _dBUserRole As Common.DAL.Silos.DBUserRole.API

        Private _dBUserRole_InvalidSQLRole_IsInstantiated As Boolean
        ''' <summary>
        ''' DBUserRole_InvalidSQLRole and the MissingSQLRole pair below are DBUserRole variants.
        ''' SQLUser_Invalid and SQLUser_Missing further down are separate stems with similar words.
        ''' </summary>
        Private _dBUserRole_InvalidSQLRole As Common.DAL.Silos.DBUserRole_InvalidSQLRole.API

        Private _dBUserRole_MissingSQLRole_IsInstantiated As Boolean
        Private _dBUserRole_MissingSQLRole As Common.DAL.Silos.DBUserRole_MissingSQLRole.API

        Private _dBUserRoleSecurity_IsInstantiated As Boolean
        ''' <summary>
        ''' DBUserRoleSecurity has three variants: _IsFullAccess, _List and _Refresh. Each is a pair
        ''' of its own beside this base pair.
        ''' </summary>
        Private _dBUserRoleSecurity As Common.DAL.Silos.DBUserRoleSecurity.API

        Private _dBUserRoleSecurity_IsFullAccess_IsInstantiated As Boolean
        Private _dBUserRoleSecurity_IsFullAccess As Common.DAL.Silos.DBUserRoleSecurity_IsFullAccess.API

        Private _dBUserRoleSecurity_List_IsInstantiated As Boolean
        Private _dBUserRoleSecurity_List As Common.DAL.Silos.DBUserRoleSecurity_List.API

        Private _dBUserRoleSecurity_Refresh_IsInstantiated As Boolean
        ''' <summary>
        ''' Seven stems in this region carry a _Refresh variant: DBUserRoleSecurity,
        ''' ProjectEfficiency, ProjectQuality, TaxReturnComplexity, TeamLeaveAllowance, TimesheetKPI
        ''' and WorkflowAction. Finding them all means searching for the suffix, since each is its
        ''' own pair.
        ''' </summary>
        Private _dBUserRoleSecurity_Refresh As Common.DAL.Silos.DBUserRoleSecurity_Refresh.API

        Private _dBUserTeamRole_IsInstantiated As Boolean
        Private _dBUserTeamRole As Common.DAL.Silos.DBUserTeamRole.API

        Private _dBWebCacheExpiry_IsInstantiated As Boolean
        Private _dBWebCacheExpiry As Common.DAL.Silos.DBWebCacheExpiry.API

        Private _dropAllFunctions_IsInstantiated As Boolean
        ''' <summary>
        ''' DropAllFunctions is a standalone stem. It shares only words with SQLRoleMember_DropAll
        ''' further down, and the two flags are unrelated.
        ''' </summary>
        Private _dropAllFunctions As Common.DAL.Silos.DropAllFunctions.API

        Private _employerType_IsInstantiated As Boolean
        Private _employerType As Common.DAL.Silos.EmployerType.API

        Private _engagementLetter_IsInstantiated As Boolean
        ''' <summary>
        ''' _engagementLetter is the base of nine underscore variants, from _Accepted to _TermsSent.
        ''' EngagementLetterStatus after them is a separate stem with no underscore.
        ''' </summary>
        Private _engagementLetter As Common.DAL.Silos.EngagementLetter.API

        Private _engagementLetter_Accepted_IsInstantiated As Boolean
        Private _engagementLetter_Accepted As Common.DAL.Silos.EngagementLetter_Accepted.API

        Private _engagementLetter_Declined_IsInstantiated As Boolean
        Private _engagementLetter_Declined As Common.DAL.Silos.EngagementLetter_Declined.API

        Private _engagementLetter_IsTermsEmailRequired_IsInstantiated As Boolean
        Private _engagementLetter_IsTermsEmailRequired As Common.DAL.Silos.EngagementLetter_IsTermsEmailRequired.API

        Private _engagementLetter_List_IsInstantiated As Boolean
        Private _engagementLetter_List As Common.DAL.Silos.EngagementLetter_List.API

        Private _engagementLetter_NotRequired_IsInstantiated As Boolean
        ''' <summary>
        ''' EngagementLetter_NotRequired and ProjectQuality_NotRequired share a suffix under
        ''' different bases. They are separate pairs.
        ''' </summary>
        Private _engagementLetter_NotRequired As Common.DAL.Silos.EngagementLetter_NotRequired.API

        Private _engagementLetter_ReadyToSend_IsInstantiated As Boolean
        Private _engagementLetter_ReadyToSend As Common.DAL.Silos.EngagementLetter_ReadyToSend.API

        Private _engagementLetter_Sent_IsInstantiated As Boolean
        ''' <summary>
        ''' _Sent and the _TermsSent pair below are two variants of EngagementLetter with two flags.
        ''' Code that reaches one does not reach the other.
        ''' </summary>
        Private _engagementLetter_Sent As Common.DAL.Silos.EngagementLetter_Sent.API

        Private _engagementLetter_SimpleList_IsInstantiated As Boolean
        Private _engagementLetter_SimpleList As Common.DAL.Silos.EngagementLetter_SimpleList.API

        Private _engagementLetter_TermsSent_IsInstantiated As Boolean
        Private _engagementLetter_TermsSent As Common.DAL.Silos.EngagementLetter_TermsSent.API

        Private _engagementLetterStatus_IsInstantiated As Boolean
        Private _engagementLetterStatus As Common.DAL.Silos.EngagementLetterStatus.API

        Private _errorLog_IsInstantiated As Boolean
        ''' <summary>
        ''' _errorLog has four variants: _Overnight, _Retry, _SQLTimeoutAlertText and
        ''' _SQLTimeoutList. Each is a separate pair.
        ''' </summary>
        Private _errorLog As Common.DAL.Silos.ErrorLog.API

        Private _errorLog_Overnight_IsInstantiated As Boolean
        ''' <summary>
        ''' ErrorLog_Overnight, EventLog_Overnight, LoginSession_Overnight and
        ''' TwoFactorDevice_Overnight share their suffix with the standalone Overnight stem. All
        ''' five are separate pairs declared against separate types.
        ''' </summary>
        Private _errorLog_Overnight As Common.DAL.Silos.ErrorLog_Overnight.API

        Private _errorLog_Retry_IsInstantiated As Boolean
        Private _errorLog_Retry As Common.DAL.Silos.ErrorLog_Retry.API

        Private _errorLog_SQLTimeoutAlertText_IsInstantiated As Boolean
        Private _errorLog_SQLTimeoutAlertText As Common.DAL.Silos.ErrorLog_SQLTimeoutAlertText.API

        Private _errorLog_SQLTimeoutList_IsInstantiated As Boolean
        Private _errorLog_SQLTimeoutList As Common.DAL.Silos.ErrorLog_SQLTimeoutList.API

        Private _errorType_IsInstantiated As Boolean
        Private _errorType As Common.DAL.Silos.ErrorType.API

        Private _eventLog_IsInstantiated As Boolean
        ''' <summary>
        ''' _eventLog is the base of ten variants, from _AutoComplete to _Overnight. Because the
        ''' type is written with its Common.DAL.Silos path, the name EventLog here is resolved
        ''' inside that namespace.
        ''' </summary>
        Private _eventLog As Common.DAL.Silos.EventLog.API

        Private _eventLog_AutoComplete_IsInstantiated As Boolean
        ''' <summary>
        ''' AutoComplete and the Complete pair further down are distinct stems. EventLog_Complete is
        ''' not a shorter form of EventLog_AutoComplete, and each flag is set on its own.
        ''' </summary>
        Private _eventLog_AutoComplete As Common.DAL.Silos.EventLog_AutoComplete.API

        Private _eventLog_CCHClientExport_IsInstantiated As Boolean
        ''' <summary>
        ''' These three EventLog CCH variants echo the CCHClientExportLog, CCHTaxReturnExportLog and
        ''' CCHTaxReturnImport stems above, but they are EventLog pairs with their own flags and
        ''' types.
        ''' </summary>
        Private _eventLog_CCHClientExport As Common.DAL.Silos.EventLog_CCHClientExport.API

        Private _eventLog_CCHTaxReturnExport_IsInstantiated As Boolean
        Private _eventLog_CCHTaxReturnExport As Common.DAL.Silos.EventLog_CCHTaxReturnExport.API

        Private _eventLog_CCHTaxReturnImport_IsInstantiated As Boolean
        Private _eventLog_CCHTaxReturnImport As Common.DAL.Silos.EventLog_CCHTaxReturnImport.API

        Private _eventLog_Complete_IsInstantiated As Boolean
        Private _eventLog_Complete As Common.DAL.Silos.EventLog_Complete.API

        Private _eventLog_DeploymentList_IsInstantiated As Boolean
        ''' <summary>
        ''' EventLog_DeploymentList is separate from Config_Deployment and from the Set and ReSet
        ''' deployment pairs in the Config group.
        ''' </summary>
        Private _eventLog_DeploymentList As Common.DAL.Silos.EventLog_DeploymentList.API

        Private _eventLog_InProgressList_IsInstantiated As Boolean
        Private _eventLog_InProgressList As Common.DAL.Silos.EventLog_InProgressList.API

        Private _eventLog_List_IsInstantiated As Boolean
        Private _eventLog_List As Common.DAL.Silos.EventLog_List.API

        Private _eventLog_Notes_IsInstantiated As Boolean
        Private _eventLog_Notes As Common.DAL.Silos.EventLog_Notes.API

        Private _eventLog_Overnight_IsInstantiated As Boolean
        Private _eventLog_Overnight As Common.DAL.Silos.EventLog_Overnight.API

        Private _eventStatus_IsInstantiated As Boolean
        Private _eventStatus As Common.DAL.Silos.EventStatus.API

        Private _exchangeRate_IsInstantiated As Boolean
        ''' <summary>
        ''' ExchangeRate and ExchangeRateDate each carry the same four variants: _Commit, _Import,
        ''' _InvalidImport and _ValidImport. Each group is declared on its own, so extending one
        ''' does not extend its partner.
        ''' </summary>
        Private _exchangeRate As Common.DAL.Silos.ExchangeRate.API

        Private _exchangeRate_Commit_IsInstantiated As Boolean
        Private _exchangeRate_Commit As Common.DAL.Silos.ExchangeRate_Commit.API

        Private _exchangeRate_Import_IsInstantiated As Boolean
        Private _exchangeRate_Import As Common.DAL.Silos.ExchangeRate_Import.API

        Private _exchangeRate_InvalidImport_IsInstantiated As Boolean
        ''' <summary>
        ''' InvalidImport and the ValidImport pair below are two pairs, not one pair read two ways.
        ''' Each has its own flag and API type.
        ''' </summary>
        Private _exchangeRate_InvalidImport As Common.DAL.Silos.ExchangeRate_InvalidImport.API

        Private _exchangeRate_ValidImport_IsInstantiated As Boolean
        Private _exchangeRate_ValidImport As Common.DAL.Silos.ExchangeRate_ValidImport.API

        Private _exchangeRateDate_IsInstantiated As Boolean
        Private _exchangeRateDate As Common.DAL.Silos.ExchangeRateDate.API

        Private _exchangeRateDate_Commit_IsInstantiated As Boolean
        Private _exchangeRateDate_Commit As Common.DAL.Silos.ExchangeRateDate_Commit.API

        Private _exchangeRateDate_Import_IsInstantiated As Boolean
        Private _exchangeRateDate_Import As Common.DAL.Silos.ExchangeRateDate_Import.API

        Private _exchangeRateDate_InvalidImport_IsInstantiated As Boolean
        Private _exchangeRateDate_InvalidImport As Common.DAL.Silos.ExchangeRateDate_InvalidImport.API

        Private _exchangeRateDate_ValidImport_IsInstantiated As Boolean
        Private _exchangeRateDate_ValidImport As Common.DAL.Silos.ExchangeRateDate_ValidImport.API

        Private _exchangeRateDateImport_Delete_IsInstantiated As Boolean
        ''' <summary>
        ''' This region declares no _exchangeRateDateImport base pair, only its three variants
        ''' _Delete, _DeleteInvalid and _Validate. ExchangeRateImport further down is declared the
        ''' same way, so neither group has a flag for its bare stem.
        ''' </summary>
        Private _exchangeRateDateImport_Delete As Common.DAL.Silos.ExchangeRateDateImport_Delete.API

        Private _exchangeRateDateImport_DeleteInvalid_IsInstantiated As Boolean
        Private _exchangeRateDateImport_DeleteInvalid As Common.DAL.Silos.ExchangeRateDateImport_DeleteInvalid.API

        Private _exchangeRateDateImport_Validate_IsInstantiated As Boolean
        Private _exchangeRateDateImport_Validate As Common.DAL.Silos.ExchangeRateDateImport_Validate.API

        Private _exchangeRateImport_Delete_IsInstantiated As Boolean
        ''' <summary>
        ''' The three ExchangeRateImport variants mirror the three ExchangeRateDateImport ones
        ''' above. They are separate pairs and can differ in state on the same instance.
        ''' </summary>
        Private _exchangeRateImport_Delete As Common.DAL.Silos.ExchangeRateImport_Delete.API

        Private _exchangeRateImport_DeleteInvalid_IsInstantiated As Boolean
        Private _exchangeRateImport_DeleteInvalid As Common.DAL.Silos.ExchangeRateImport_DeleteInvalid.API

        Private _exchangeRateImport_Validate_IsInstantiated As Boolean
        Private _exchangeRateImport_Validate As Common.DAL.Silos.ExchangeRateImport_Validate.API

        Private _exchangeRateSource_IsInstantiated As Boolean
        Private _exchangeRateSource As Common.DAL.Silos.ExchangeRateSource.API

        Private _expenseCategory_IsInstantiated As Boolean
        Private _expenseCategory As Common.DAL.Silos.ExpenseCategory.API

        Private _expenseType_IsInstantiated As Boolean
        Private _expenseType As Common.DAL.Silos.ExpenseType.API

        Private _expenseType_ByTaxProperty_IsInstantiated As Boolean
        ''' <summary>
        ''' ExpenseType_ByTaxProperty is an ExpenseType variant. It has no link to the TaxProperty
        ''' stem further down beyond the words in its name.
        ''' </summary>
        Private _expenseType_ByTaxProperty As Common.DAL.Silos.ExpenseType_ByTaxProperty.API

        Private _extensionStatus_IsInstantiated As Boolean
        Private _extensionStatus As Common.DAL.Silos.ExtensionStatus.API

        Private _extensionType_IsInstantiated As Boolean
        ''' <summary>
        ''' ExtensionType has one variant, _ExtensionDate. ClientExtensionType and
        ''' ProjectTypeExtensionType elsewhere are stems of their own.
        ''' </summary>
        Private _extensionType As Common.DAL.Silos.ExtensionType.API

        Private _extensionType_ExtensionDate_IsInstantiated As Boolean
        Private _extensionType_ExtensionDate As Common.DAL.Silos.ExtensionType_ExtensionDate.API

        Private _fBARAccountType_IsInstantiated As Boolean
        ''' <summary>
        ''' FBARAccountType becomes fBARAccountType, with only the F lowered. Compare TaxFBAR
        ''' further down, where FBAR follows Tax and keeps all four capitals as taxFBAR.
        ''' </summary>
        Private _fBARAccountType As Common.DAL.Silos.FBARAccountType.API

        Private _fileRef_IsInstantiated As Boolean
        ''' <summary>
        ''' FileRef has two variants, _FileStorageList and _OrphanList. Address_DeleteOrphans above
        ''' is unrelated despite the shared word.
        ''' </summary>
        Private _fileRef As Common.DAL.Silos.FileRef.API

        Private _fileRef_FileStorageList_IsInstantiated As Boolean
        Private _fileRef_FileStorageList As Common.DAL.Silos.FileRef_FileStorageList.API

        Private _fileRef_OrphanList_IsInstantiated As Boolean
        Private _fileRef_OrphanList As Common.DAL.Silos.FileRef_OrphanList.API

        Private _fileSubType_IsInstantiated As Boolean
        Private _fileSubType As Common.DAL.Silos.FileSubType.API

        Private _filingMethod_IsInstantiated As Boolean
        ''' <summary>
        ''' FilingMethod and FilingStatus are standalone stems. TaxReturn_Filing,
        ''' TaxReturn_StateFiling and TaxStateFiling further down are other stems with other flags.
        ''' </summary>
        Private _filingMethod As Common.DAL.Silos.FilingMethod.API

        Private _filingStatus_IsInstantiated As Boolean
        Private _filingStatus As Common.DAL.Silos.FilingStatus.API

        Private _foreignTaxStatus_IsInstantiated As Boolean
        Private _foreignTaxStatus As Common.DAL.Silos.ForeignTaxStatus.API

        Private _form1099AnswerType_IsInstantiated As Boolean
        ''' <summary>
        ''' Digits in a type name pass into the stem unchanged: Form1099AnswerType gives
        ''' _form1099AnswerType, and Form5471FiledType just below gives _form5471FiledType.
        ''' </summary>
        Private _form1099AnswerType As Common.DAL.Silos.Form1099AnswerType.API

        Private _form5471FiledType_IsInstantiated As Boolean
        Private _form5471FiledType As Common.DAL.Silos.Form5471FiledType.API

        Private _fragment_IsInstantiated As Boolean
        Private _fragment As Common.DAL.Silos.Fragment.API

        Private _fTCPaymentType_IsInstantiated As Boolean
        ''' <summary>
        ''' FTCPaymentType lowers to fTCPaymentType. It is unrelated to TaxPaymentType further down,
        ''' where PaymentType follows Tax and keeps its capital P.
        ''' </summary>
        Private _fTCPaymentType As Common.DAL.Silos.FTCPaymentType.API

        Private _giftCorpType_IsInstantiated As Boolean
        ''' <summary>
        ''' GiftCorpType is a standalone stem. TaxGift_FromCorp further down is a TaxGift variant
        ''' with a separate flag.
        ''' </summary>
        Private _giftCorpType As Common.DAL.Silos.GiftCorpType.API

        Private _helpText_IsInstantiated As Boolean
        Private _helpText As Common.DAL.Silos.HelpText.API

        Private _helpText_All_IsInstantiated As Boolean
        ''' <summary>
        ''' HelpText_All and TaxReturnTypeCaption_All share a suffix under different bases. Each is
        ''' its own pair.
        ''' </summary>
        Private _helpText_All As Common.DAL.Silos.HelpText_All.API

        Private _hourOfDay_IsInstantiated As Boolean
        ''' <summary>
        ''' HourOfDay, MonthOfYear and DayOfWeek are three separate stems. Each holds its own
        ''' reference and flag.
        ''' </summary>
        Private _hourOfDay As Common.DAL.Silos.HourOfDay.API

        Private _hSACoverageType_IsInstantiated As Boolean
        ''' <summary>
        ''' HSACoverageType lowers to hSACoverageType. The TaxReturn_HSAContribution and
        ''' TaxReturn_HSADistribution pairs keep HSA in capitals because it follows the underscore.
        ''' </summary>
        Private _hSACoverageType As Common.DAL.Silos.HSACoverageType.API

        Private _identityType_IsInstantiated As Boolean
        Private _identityType As Common.DAL.Silos.IdentityType.API

        Private _improvementType_IsInstantiated As Boolean
        Private _improvementType As Common.DAL.Silos.ImprovementType.API

        Private _incomeType_IsInstantiated As Boolean
        ''' <summary>
        ''' IncomeType is a standalone stem. TaxReturnTypeIncomeType further down is a different
        ''' stem whose name merely contains these words.
        ''' </summary>
        Private _incomeType As Common.DAL.Silos.IncomeType.API

        Private _iRAType_IsInstantiated As Boolean
        ''' <summary>
        ''' IRAType and the ISAType pair below lower to iRAType and iSAType. The stems differ by one
        ''' letter and both flags are Boolean, so swapping the two flag names still compiles.
        ''' </summary>
        Private _iRAType As Common.DAL.Silos.IRAType.API

        Private _iSAType_IsInstantiated As Boolean
        Private _iSAType As Common.DAL.Silos.ISAType.API

        Private _jobTitle_IsInstantiated As Boolean
        Private _jobTitle As Common.DAL.Silos.JobTitle.API

        Private _jobTitleGroup_IsInstantiated As Boolean
        ''' <summary>
        ''' JobTitleGroup is a stem of its own, not a JobTitle variant, because no underscore
        ''' separates Title and Group.
        ''' </summary>
        Private _jobTitleGroup As Common.DAL.Silos.JobTitleGroup.API

        Private _kPIReportStatus_IsInstantiated As Boolean
        ''' <summary>
        ''' KPIReportStatus and KPIStatus lower to kPIReportStatus and kPIStatus. The TimesheetKPI
        ''' variants further down keep KPI in capitals because KPI is not at the start of that type
        ''' name.
        ''' </summary>
        Private _kPIReportStatus As Common.DAL.Silos.KPIReportStatus.API

        Private _kPIStatus_IsInstantiated As Boolean
        Private _kPIStatus As Common.DAL.Silos.KPIStatus.API


        Private _lastTaxFileYearType_IsInstantiated As Boolean
        ''' <summary>
        ''' LastTaxFileYearType and TaxReturn_LastTaxFileYear are two stems with separate flags, so
        ''' the Type pair here does not mark the TaxReturn one.
        ''' </summary>
        Private _lastTaxFileYearType As Common.DAL.Silos.LastTaxFileYearType.API

        Private _legacyProject_IsInstantiated As Boolean
        ''' <summary>
        ''' LegacyProject has two variants, _CanNotBeConverted and _List. LegacyProjectStatus after
        ''' them is a separate stem.
        ''' </summary>
        Private _legacyProject As Common.DAL.Silos.LegacyProject.API

        Private _legacyProject_CanNotBeConverted_IsInstantiated As Boolean
        Private _legacyProject_CanNotBeConverted As Common.DAL.Silos.LegacyProject_CanNotBeConverted.API

        Private _legacyProject_List_IsInstantiated As Boolean
        Private _legacyProject_List As Common.DAL.Silos.LegacyProject_List.API

        Private _legacyProjectStatus_IsInstantiated As Boolean
        Private _legacyProjectStatus As Common.DAL.Silos.LegacyProjectStatus.API

        Private _lifeInsuranceType_IsInstantiated As Boolean
        Private _lifeInsuranceType As Common.DAL.Silos.LifeInsuranceType.API

        Private _livedWith_IsInstantiated As Boolean
        Private _livedWith As Common.DAL.Silos.LivedWith.API

        Private _localDateTime_IsInstantiated As Boolean
        ''' <summary>
        ''' LocalDateTime is a standalone stem. SysDate and SysDateTime further down are two other
        ''' stems with their own flags.
        ''' </summary>
        Private _localDateTime As Common.DAL.Silos.LocalDateTime.API

        Private _location_IsInstantiated As Boolean
        Private _location As Common.DAL.Silos.Location.API

        Private _login_IsInstantiated As Boolean
        Private _login As Common.DAL.Silos.Login.API

        Private _loginSession_IsInstantiated As Boolean
        ''' <summary>
        ''' Login, LoginSession and LoginSession_Overnight are three separate pairs. LoginSession is
        ''' not a Login variant because no underscore follows Login.
        ''' </summary>
        Private _loginSession As Common.DAL.Silos.LoginSession.API

        Private _loginSession_Overnight_IsInstantiated As Boolean
        Private _loginSession_Overnight As Common.DAL.Silos.LoginSession_Overnight.API

        Private _maritalStatus_IsInstantiated As Boolean
        Private _maritalStatus As Common.DAL.Silos.MaritalStatus.API

        Private _monthOfYear_IsInstantiated As Boolean
        Private _monthOfYear As Common.DAL.Silos.MonthOfYear.API

        Private _nationalityType_IsInstantiated As Boolean
        ''' <summary>
        ''' NationalityType and TaxReturn_Nationality are separate stems. The same holds for
        ''' MaritalStatus above and TaxReturn_MaritalStatus.
        ''' </summary>
        Private _nationalityType As Common.DAL.Silos.NationalityType.API

        Private _office_IsInstantiated As Boolean
        ''' <summary>
        ''' Office has two variants, _List and _SimpleList. Each is filled independently of the base
        ''' pair.
        ''' </summary>
        Private _office As Common.DAL.Silos.Office.API

        Private _office_List_IsInstantiated As Boolean
        Private _office_List As Common.DAL.Silos.Office_List.API

        Private _office_SimpleList_IsInstantiated As Boolean
        Private _office_SimpleList As Common.DAL.Silos.Office_SimpleList.API

        Private _overnight_IsInstantiated As Boolean
        Private _overnight As Common.DAL.Silos.Overnight.API

        Private _parentUserGroup_IsInstantiated As Boolean
        Private _parentUserGroup As Common.DAL.Silos.ParentUserGroup.API

        Private _paymentBasisType_IsInstantiated As Boolean
        Private _paymentBasisType As Common.DAL.Silos.PaymentBasisType.API

        Private _pensionContributionType_IsInstantiated As Boolean
        Private _pensionContributionType As Common.DAL.Silos.PensionContributionType.API

        Private _pensionType_IsInstantiated As Boolean
        Private _pensionType As Common.DAL.Silos.PensionType.API

        Private _permissions_IsInstantiated As Boolean
        ''' <summary>
        ''' Permissions ends in s, while PermissionType below does not. PermissionType is therefore
        ''' not a variant of Permissions, whose only variant here is _permissions_Web.
        ''' </summary>
        Private _permissions As Common.DAL.Silos.Permissions.API

        Private _permissions_Web_IsInstantiated As Boolean
        Private _permissions_Web As Common.DAL.Silos.Permissions_Web.API

        Private _permissionType_IsInstantiated As Boolean
        Private _permissionType As Common.DAL.Silos.PermissionType.API

        Private _project_IsInstantiated As Boolean
        ''' <summary>
        ''' _project is the base of 22 underscore variants, from _project_AssignedToUID to
        ''' _project_SimpleList. The ProjectAction, ProjectComplexity and later Project stems are
        ''' not among them because they lack the underscore.
        ''' </summary>
        Private _project As Common.DAL.Silos.Project.API

        Private _project_AssignedToUID_IsInstantiated As Boolean
        ''' <summary>
        ''' AssignedToUID keeps UID in capitals because it is not at the start of the type name.
        ''' Only the P of Project is lowered.
        ''' </summary>
        Private _project_AssignedToUID As Common.DAL.Silos.Project_AssignedToUID.API

        Private _project_AtRiskList_IsInstantiated As Boolean
        Private _project_AtRiskList As Common.DAL.Silos.Project_AtRiskList.API


        Private _project_CalcTotals_IsInstantiated As Boolean
        ''' <summary>
        ''' Project_CalcTotals, TaxFBAR_CalcTotals, TaxPFIC_CalcTotals and TaxReturn_CalcTotals
        ''' share a suffix only by name. Each is a variant of a different base and has its own flag.
        ''' </summary>
        Private _project_CalcTotals As Common.DAL.Silos.Project_CalcTotals.API

        Private _project_ChildList_IsInstantiated As Boolean
        Private _project_ChildList As Common.DAL.Silos.Project_ChildList.API

        Private _project_Copy_IsInstantiated As Boolean
        ''' <summary>
        ''' Project_Copy is separate from Address_Copy and TaxReturn_Copy. The _Copy suffix appears
        ''' under three bases with three separate pairs.
        ''' </summary>
        Private _project_Copy As Common.DAL.Silos.Project_Copy.API

        Private _project_CurrentSimpleList_IsInstantiated As Boolean
        Private _project_CurrentSimpleList As Common.DAL.Silos.Project_CurrentSimpleList.API

        Private _project_DIHKPIPerformanceByProjectComplexitySummaryList_IsInstantiated As Boolean
        ''' <summary>
        ''' The DIH and DIR pairs form two sets that are not the same size. DIH has
        ''' ByProjectComplexitySummaryList, PerformanceList and PerformanceSummaryList, while DIR
        ''' has ByTeamMemberList, ByTeamMemberSummaryList, PerformanceList and
        ''' PerformanceSummaryList.
        ''' </summary>
        Private _project_DIHKPIPerformanceByProjectComplexitySummaryList As Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.API


        Private _project_DIHKPIPerformanceList_IsInstantiated As Boolean
        Private _project_DIHKPIPerformanceList As Common.DAL.Silos.Project_DIHKPIPerformanceList.API


        Private _project_DIHKPIPerformanceSummaryList_IsInstantiated As Boolean
        Private _project_DIHKPIPerformanceSummaryList As Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.API


        Private _project_DIRKPIPerformanceByTeamMemberList_IsInstantiated As Boolean
        Private _project_DIRKPIPerformanceByTeamMemberList As Common.DAL.Silos.Project_DIRKPIPerformanceByTeamMemberList.API


        Private _project_DIRKPIPerformanceByTeamMemberSummaryList_IsInstantiated As Boolean
        Private _project_DIRKPIPerformanceByTeamMemberSummaryList As Common.DAL.Silos.Project_DIRKPIPerformanceByTeamMemberSummaryList.API

        Private _project_DIRKPIPerformanceList_IsInstantiated As Boolean
        Private _project_DIRKPIPerformanceList As Common.DAL.Silos.Project_DIRKPIPerformanceList.API


        Private _project_DIRKPIPerformanceSummaryList_IsInstantiated As Boolean
        Private _project_DIRKPIPerformanceSummaryList As Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.API


        Private _project_FileholderList_IsInstantiated As Boolean
        Private _project_FileholderList As Common.DAL.Silos.Project_FileholderList.API

        Private _project_HasWorkFlowTypeChangedCount_IsInstantiated As Boolean
        ''' <summary>
        ''' WorkFlow is written with a capital F here, while WorkflowAction, WorkflowStatus and
        ''' WorkflowType near the end use a lowercase f. A case-sensitive text search for either
        ''' spelling misses the other.
        ''' </summary>
        Private _project_HasWorkFlowTypeChangedCount As Common.DAL.Silos.Project_HasWorkFlowTypeChangedCount.API

        Private _project_List_IsInstantiated As Boolean
        Private _project_List As Common.DAL.Silos.Project_List.API

        Private _project_PipelinePerformanceByTeamRoleList_IsInstantiated As Boolean
        ''' <summary>
        ''' The four Pipeline pairs form two List and SummaryList couples, one by team role and one
        ''' overall. Each of the four has its own flag.
        ''' </summary>
        Private _project_PipelinePerformanceByTeamRoleList As Common.DAL.Silos.Project_PipelinePerformanceByTeamRoleList.API

        Private _project_PipelinePerformanceByTeamRoleSummaryList_IsInstantiated As Boolean
        Private _project_PipelinePerformanceByTeamRoleSummaryList As Common.DAL.Silos.Project_PipelinePerformanceByTeamRoleSummaryList.API

        Private _project_PipelinePerformanceList_IsInstantiated As Boolean
        Private _project_PipelinePerformanceList As Common.DAL.Silos.Project_PipelinePerformanceList.API

        Private _project_PipelinePerformanceSummaryList_IsInstantiated As Boolean
        Private _project_PipelinePerformanceSummaryList As Common.DAL.Silos.Project_PipelinePerformanceSummaryList.API

        Private _project_RelatedList_IsInstantiated As Boolean
        Private _project_RelatedList As Common.DAL.Silos.Project_RelatedList.API

        Private _project_SimpleList_IsInstantiated As Boolean
        Private _project_SimpleList As Common.DAL.Silos.Project_SimpleList.API

        Private _projectAction_IsInstantiated As Boolean
        ''' <summary>
        ''' ProjectAction is a separate stem from Project, with one variant, _List. Creating it does
        ''' not depend on the _project pair.
        ''' </summary>
        Private _projectAction As Common.DAL.Silos.ProjectAction.API

        Private _projectAction_List_IsInstantiated As Boolean
        Private _projectAction_List As Common.DAL.Silos.ProjectAction_List.API

        Private _projectComplexity_IsInstantiated As Boolean
        ''' <summary>
        ''' ProjectComplexity, ProjectComplexityType and ProjectComplexityValue are three stems.
        ''' TaxReturnComplexity further down is a fourth, with a _Refresh variant that none of these
        ''' three has.
        ''' </summary>
        Private _projectComplexity As Common.DAL.Silos.ProjectComplexity.API

        Private _projectComplexityType_IsInstantiated As Boolean
        Private _projectComplexityType As Common.DAL.Silos.ProjectComplexityType.API

        Private _projectComplexityValue_IsInstantiated As Boolean
        Private _projectComplexityValue As Common.DAL.Silos.ProjectComplexityValue.API

        Private _projectEfficiency_IsInstantiated As Boolean
        ''' <summary>
        ''' ProjectEfficiency has six variants, from _ByClientList to _TeamMemberPerformanceList.
        ''' ProjectTypeEfficiency and Client_ProjectEfficienyList are unrelated stems.
        ''' </summary>
        Private _projectEfficiency As Common.DAL.Silos.ProjectEfficiency.API

        Private _projectEfficiency_ByClientList_IsInstantiated As Boolean
        Private _projectEfficiency_ByClientList As Common.DAL.Silos.ProjectEfficiency_ByClientList.API

        Private _projectEfficiency_ByProjectList_IsInstantiated As Boolean
        Private _projectEfficiency_ByProjectList As Common.DAL.Silos.ProjectEfficiency_ByProjectList.API

        Private _projectEfficiency_ByTeamMemberList_IsInstantiated As Boolean
        Private _projectEfficiency_ByTeamMemberList As Common.DAL.Silos.ProjectEfficiency_ByTeamMemberList.API

        Private _projectEfficiency_List_IsInstantiated As Boolean
        Private _projectEfficiency_List As Common.DAL.Silos.ProjectEfficiency_List.API

        Private _projectEfficiency_Refresh_IsInstantiated As Boolean
        Private _projectEfficiency_Refresh As Common.DAL.Silos.ProjectEfficiency_Refresh.API

        Private _projectEfficiency_TeamMemberPerformanceList_IsInstantiated As Boolean
        Private _projectEfficiency_TeamMemberPerformanceList As Common.DAL.Silos.ProjectEfficiency_TeamMemberPerformanceList.API

        Private _projectPrice_IsInstantiated As Boolean
        ''' <summary>
        ''' ProjectPrice has only the _Insert variant. ClientPrice_Insert above is a different pair
        ''' under a different base.
        ''' </summary>
        Private _projectPrice As Common.DAL.Silos.ProjectPrice.API

        Private _projectPrice_Insert_IsInstantiated As Boolean
        Private _projectPrice_Insert As Common.DAL.Silos.ProjectPrice_Insert.API

        Private _projectQuality_IsInstantiated As Boolean
        ''' <summary>
        ''' ProjectQuality has nine variants, from _ByAssessorList to _ToDoList. Each is its own
        ''' pair, and the base pair's flag says nothing about any of them.
        ''' </summary>
        Private _projectQuality As Common.DAL.Silos.ProjectQuality.API

        Private _projectQuality_ByAssessorList_IsInstantiated As Boolean
        Private _projectQuality_ByAssessorList As Common.DAL.Silos.ProjectQuality_ByAssessorList.API

        Private _projectQuality_ByTeamMemberList_IsInstantiated As Boolean
        Private _projectQuality_ByTeamMemberList As Common.DAL.Silos.ProjectQuality_ByTeamMemberList.API

        Private _projectQuality_ByTeamMemberRoleList_IsInstantiated As Boolean
        Private _projectQuality_ByTeamMemberRoleList As Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.API

        Private _projectQuality_Count_IsInstantiated As Boolean
        ''' <summary>
        ''' ProjectQuality_Count is separate from TaxReturn_QuestionScreenCount and
        ''' Project_HasWorkFlowTypeChangedCount. Each Count name belongs to its own base.
        ''' </summary>
        Private _projectQuality_Count As Common.DAL.Silos.ProjectQuality_Count.API

        Private _projectQuality_List_IsInstantiated As Boolean
        Private _projectQuality_List As Common.DAL.Silos.ProjectQuality_List.API

        Private _projectQuality_NotRequired_IsInstantiated As Boolean
        Private _projectQuality_NotRequired As Common.DAL.Silos.ProjectQuality_NotRequired.API

        Private _projectQuality_Refresh_IsInstantiated As Boolean
        Private _projectQuality_Refresh As Common.DAL.Silos.ProjectQuality_Refresh.API

        Private _projectQuality_ReportList_IsInstantiated As Boolean
        Private _projectQuality_ReportList As Common.DAL.Silos.ProjectQuality_ReportList.API

        Private _projectQuality_ToDoList_IsInstantiated As Boolean
        Private _projectQuality_ToDoList As Common.DAL.Silos.ProjectQuality_ToDoList.API

        Private _projectStatus_IsInstantiated As Boolean
        Private _projectStatus As Common.DAL.Silos.ProjectStatus.API

        Private _projectType_IsInstantiated As Boolean
        ''' <summary>
        ''' ProjectType has one variant, _SimpleList. ProjectTypeEfficiency and
        ''' ProjectTypeExtensionType below are stems of their own.
        ''' </summary>
        Private _projectType As Common.DAL.Silos.ProjectType.API

        Private _projectType_SimpleList_IsInstantiated As Boolean
        Private _projectType_SimpleList As Common.DAL.Silos.ProjectType_SimpleList.API

        Private _projectTypeEfficiency_IsInstantiated As Boolean
        Private _projectTypeEfficiency As Common.DAL.Silos.ProjectTypeEfficiency.API

        Private _projectTypeExtensionType_IsInstantiated As Boolean
        Private _projectTypeExtensionType As Common.DAL.Silos.ProjectTypeExtensionType.API

        Private _providerType_IsInstantiated As Boolean
        ''' <summary>
        ''' ProviderType is a standalone stem. TaxDependentProvider further down is unrelated beyond
        ''' the shared word.
        ''' </summary>
        Private _providerType As Common.DAL.Silos.ProviderType.API

        Private _qualityDesc_IsInstantiated As Boolean
        Private _qualityDesc As Common.DAL.Silos.QualityDesc.API

        Private _qualityRating_IsInstantiated As Boolean
        Private _qualityRating As Common.DAL.Silos.QualityRating.API

        Private _questionInfoStatus_IsInstantiated As Boolean
        Private _questionInfoStatus As Common.DAL.Silos.QuestionInfoStatus.API

        Private _questionScreen_IsInstantiated As Boolean
        ''' <summary>
        ''' QuestionScreen has one variant, _SortOrder. TaxReturn_QuestionScreen and
        ''' TaxReturn_QuestionScreenCount are TaxReturn variants with separate flags.
        ''' </summary>
        Private _questionScreen As Common.DAL.Silos.QuestionScreen.API

        Private _questionScreen_SortOrder_IsInstantiated As Boolean
        ''' <summary>
        ''' _SortOrder appears under QuestionScreen, WinScreen and WorkflowStatus. The three are
        ''' separate pairs with separate types.
        ''' </summary>
        Private _questionScreen_SortOrder As Common.DAL.Silos.QuestionScreen_SortOrder.API

        Private _questionSet_IsInstantiated As Boolean
        ''' <summary>
        ''' QuestionSet is a standalone stem. TaxReturn_QuestionSet and TaxReturn_ValidQuestionSet
        ''' are two more stems with their own flags.
        ''' </summary>
        Private _questionSet As Common.DAL.Silos.QuestionSet.API

        Private _refreshIndexes_IsInstantiated As Boolean
        ''' <summary>
        ''' Here Refresh starts the type name, so RefreshIndexes and RefreshViews are standalone
        ''' stems, not _Refresh variants of another base.
        ''' </summary>
        Private _refreshIndexes As Common.DAL.Silos.RefreshIndexes.API

        Private _refreshViews_IsInstantiated As Boolean
        Private _refreshViews As Common.DAL.Silos.RefreshViews.API

        Private _remoteServer_IsInstantiated As Boolean
        ''' <summary>
        ''' RemoteServer has one variant, _UpdateScript. RemoteServerType below is a stem of its
        ''' own.
        ''' </summary>
        Private _remoteServer As Common.DAL.Silos.RemoteServer.API

        Private _remoteServer_UpdateScript_IsInstantiated As Boolean
        Private _remoteServer_UpdateScript As Common.DAL.Silos.RemoteServer_UpdateScript.API

        Private _remoteServerType_IsInstantiated As Boolean
        Private _remoteServerType As Common.DAL.Silos.RemoteServerType.API

        Private _reportSection_IsInstantiated As Boolean
        ''' <summary>
        ''' ReportSection, TemplateSection and DBMenuSection share the word Section only. They are
        ''' three separate pairs.
        ''' </summary>
        Private _reportSection As Common.DAL.Silos.ReportSection.API

        Private _residenceStatus_IsInstantiated As Boolean
        ''' <summary>
        ''' ResidenceStatus and ResidenceType are two stems with no underscore link. Each has its
        ''' own flag.
        ''' </summary>
        Private _residenceStatus As Common.DAL.Silos.ResidenceStatus.API

        Private _residenceType_IsInstantiated As Boolean
        Private _residenceType As Common.DAL.Silos.ResidenceType.API


        Private _reviewStatus_IsInstantiated As Boolean
        Private _reviewStatus As Common.DAL.Silos.ReviewStatus.API

        Private _reviewStatus_FFEligibility_IsInstantiated As Boolean
        ''' <summary>
        ''' ReviewStatus has one variant, _FFEligibility, which keeps FF in capitals because it
        ''' follows the underscore.
        ''' </summary>
        Private _reviewStatus_FFEligibility As Common.DAL.Silos.ReviewStatus_FFEligibility.API


        Private _revokeAndGrant_IsInstantiated As Boolean
        Private _revokeAndGrant As Common.DAL.Silos.RevokeAndGrant.API

        Private _rowSecurity_IsInstantiated As Boolean
        Private _rowSecurity As Common.DAL.Silos.RowSecurity.API

        Private _scheduleK1AvailabilityType_IsInstantiated As Boolean
        ''' <summary>
        ''' The digit in ScheduleK1AvailabilityType passes into the stem unchanged, and the K after
        ''' Schedule keeps its capital.
        ''' </summary>
        Private _scheduleK1AvailabilityType As Common.DAL.Silos.ScheduleK1AvailabilityType.API

        Private _serverEdition_IsInstantiated As Boolean
        Private _serverEdition As Common.DAL.Silos.ServerEdition.API

        Private _serviceLine_IsInstantiated As Boolean
        Private _serviceLine As Common.DAL.Silos.ServiceLine.API

        Private _serviceLineRole_IsInstantiated As Boolean
        ''' <summary>
        ''' ServiceLineRole is its own stem, not a ServiceLine variant, because no underscore
        ''' separates Line and Role.
        ''' </summary>
        Private _serviceLineRole As Common.DAL.Silos.ServiceLineRole.API

        Private _sex_IsInstantiated As Boolean
        ''' <summary>
        ''' The type is written with its Common.DAL.Silos path, so the short name Sex is resolved
        ''' inside that namespace.
        ''' </summary>
        Private _sex As Common.DAL.Silos.Sex.API

        Private _signatureAuthorityRefType_IsInstantiated As Boolean
        Private _signatureAuthorityRefType As Common.DAL.Silos.SignatureAuthorityRefType.API

        Private _sIPType_IsInstantiated As Boolean
        ''' <summary>
        ''' SIPType lowers to sIPType. TaxReturn_SIPP is a separate stem whose name ends in SIPP,
        ''' and it shares no flag with this one.
        ''' </summary>
        Private _sIPType As Common.DAL.Silos.SIPType.API

        Private _spouseDeduction_IsInstantiated As Boolean
        Private _spouseDeduction As Common.DAL.Silos.SpouseDeduction.API

        Private _sQLAccess_IsInstantiated As Boolean
        ''' <summary>
        ''' SQLAccess lowers to sQLAccess with only the S lowered. DBUser_BlockSQLAccess above is a
        ''' different pair.
        ''' </summary>
        Private _sQLAccess As Common.DAL.Silos.SQLAccess.API

        ''' <summary>
        ''' AddAll and DropAll are separate accessor pairs, each with its own flag. Creating one of
        ''' them leaves the other flag unchanged.
        ''' </summary>
        Private _sQLRoleMember_AddAll_IsInstantiated As Boolean
        Private _sQLRoleMember_AddAll As Common.DAL.Silos.SQLRoleMember_AddAll.API

        Private _sQLRoleMember_DropAll_IsInstantiated As Boolean
        ''' <summary>
        ''' This region declares no _sQLRoleMember base pair. AddAll and DropAll are the only
        ''' SQLRoleMember stems, so a new SQLRoleMember variant needs its own pair just like these.
        ''' </summary>
        Private _sQLRoleMember_DropAll As Common.DAL.Silos.SQLRoleMember_DropAll.API

        Private _sQLUser_Invalid_IsInstantiated As Boolean
        ''' <summary>
        ''' SQLUser_Invalid and the SQLUser_Missing pair below have no base _sQLUser pair in this
        ''' region. They are also separate from DBUserRole_InvalidSQLRole and
        ''' DBUserRole_MissingSQLRole.
        ''' </summary>
        Private _sQLUser_Invalid As Common.DAL.Silos.SQLUser_Invalid.API

        Private _sQLUser_Missing_IsInstantiated As Boolean
        Private _sQLUser_Missing As Common.DAL.Silos.SQLUser_Missing.API

        Private _sysDate_IsInstantiated As Boolean
        Private _sysDate As Common.DAL.Silos.SysDate.API

        Private _sysDateTime_IsInstantiated As Boolean
        ''' <summary>
        ''' SysDate and SysDateTime differ only by the Time ending. They are two pairs with two
        ''' flags.
        ''' </summary>
        Private _sysDateTime As Common.DAL.Silos.SysDateTime.API

        Private _taxAdvanceChildTaxCredit_IsInstantiated As Boolean
        ''' <summary>
        ''' The base, _CodeGen, _List and _SimpleList layout recurs across many Tax stems, but each
        ''' stem spells out its own set. TaxAdvanceChildTaxCredit here has _List and _SimpleList but
        ''' no _CodeGen.
        ''' </summary>
        Private _taxAdvanceChildTaxCredit As Common.DAL.Silos.TaxAdvanceChildTaxCredit.API

        Private _taxAdvanceChildTaxCredit_List_IsInstantiated As Boolean
        Private _taxAdvanceChildTaxCredit_List As Common.DAL.Silos.TaxAdvanceChildTaxCredit_List.API

        Private _taxAdvanceChildTaxCredit_SimpleList_IsInstantiated As Boolean
        Private _taxAdvanceChildTaxCredit_SimpleList As Common.DAL.Silos.TaxAdvanceChildTaxCredit_SimpleList.API

        Private _taxAlimony_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxAlimony has seven variants. Paid and Received take List and SimpleList inside one
        ''' stem name, as in TaxAlimony_PaidList, rather than through a further underscore.
        ''' </summary>
        Private _taxAlimony As Common.DAL.Silos.TaxAlimony.API

        Private _taxAlimony_CodeGen_IsInstantiated As Boolean
        Private _taxAlimony_CodeGen As Common.DAL.Silos.TaxAlimony_CodeGen.API

        Private _taxAlimony_Paid_IsInstantiated As Boolean
        Private _taxAlimony_Paid As Common.DAL.Silos.TaxAlimony_Paid.API

        Private _taxAlimony_PaidList_IsInstantiated As Boolean
        Private _taxAlimony_PaidList As Common.DAL.Silos.TaxAlimony_PaidList.API

        Private _taxAlimony_PaidSimpleList_IsInstantiated As Boolean
        Private _taxAlimony_PaidSimpleList As Common.DAL.Silos.TaxAlimony_PaidSimpleList.API

        Private _taxAlimony_Received_IsInstantiated As Boolean
        Private _taxAlimony_Received As Common.DAL.Silos.TaxAlimony_Received.API

        Private _taxAlimony_ReceivedList_IsInstantiated As Boolean
        Private _taxAlimony_ReceivedList As Common.DAL.Silos.TaxAlimony_ReceivedList.API

        Private _taxAlimony_ReceivedSimpleList_IsInstantiated As Boolean
        Private _taxAlimony_ReceivedSimpleList As Common.DAL.Silos.TaxAlimony_ReceivedSimpleList.API

        Private _taxAuthority_IsInstantiated As Boolean
        Private _taxAuthority As Common.DAL.Silos.TaxAuthority.API

        Private _taxCapitalGain_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxCapitalGain, TaxCapitalGainProperty, TaxCapitalGainPropertyImprovement and
        ''' TaxCapitalGainPropertyRentalPeriod are four stems. The first two have _CodeGen, _List
        ''' and _SimpleList; the two deepest have only _List and _SimpleList.
        ''' </summary>
        Private _taxCapitalGain As Common.DAL.Silos.TaxCapitalGain.API

        Private _taxCapitalGain_CodeGen_IsInstantiated As Boolean
        Private _taxCapitalGain_CodeGen As Common.DAL.Silos.TaxCapitalGain_CodeGen.API

        Private _taxCapitalGain_List_IsInstantiated As Boolean
        Private _taxCapitalGain_List As Common.DAL.Silos.TaxCapitalGain_List.API

        Private _taxCapitalGain_SimpleList_IsInstantiated As Boolean
        Private _taxCapitalGain_SimpleList As Common.DAL.Silos.TaxCapitalGain_SimpleList.API

        Private _taxCapitalGainProperty_IsInstantiated As Boolean
        Private _taxCapitalGainProperty As Common.DAL.Silos.TaxCapitalGainProperty.API

        Private _taxCapitalGainProperty_CodeGen_IsInstantiated As Boolean
        Private _taxCapitalGainProperty_CodeGen As Common.DAL.Silos.TaxCapitalGainProperty_CodeGen.API

        Private _taxCapitalGainProperty_List_IsInstantiated As Boolean
        Private _taxCapitalGainProperty_List As Common.DAL.Silos.TaxCapitalGainProperty_List.API

        Private _taxCapitalGainProperty_SimpleList_IsInstantiated As Boolean
        Private _taxCapitalGainProperty_SimpleList As Common.DAL.Silos.TaxCapitalGainProperty_SimpleList.API

        Private _taxCapitalGainPropertyImprovement_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxCapitalGainPropertyImprovement is separate from TaxPropertyImprovement and from
        ''' TaxReturn_CapitalGainPropertyImprovement. Three stems use similar words, and each has
        ''' its own flag.
        ''' </summary>
        Private _taxCapitalGainPropertyImprovement As Common.DAL.Silos.TaxCapitalGainPropertyImprovement.API

        Private _taxCapitalGainPropertyImprovement_List_IsInstantiated As Boolean
        Private _taxCapitalGainPropertyImprovement_List As Common.DAL.Silos.TaxCapitalGainPropertyImprovement_List.API

        Private _taxCapitalGainPropertyImprovement_SimpleList_IsInstantiated As Boolean
        Private _taxCapitalGainPropertyImprovement_SimpleList As Common.DAL.Silos.TaxCapitalGainPropertyImprovement_SimpleList.API

        Private _taxCapitalGainPropertyRentalPeriod_IsInstantiated As Boolean
        Private _taxCapitalGainPropertyRentalPeriod As Common.DAL.Silos.TaxCapitalGainPropertyRentalPeriod.API

        Private _taxCapitalGainPropertyRentalPeriod_List_IsInstantiated As Boolean
        Private _taxCapitalGainPropertyRentalPeriod_List As Common.DAL.Silos.TaxCapitalGainPropertyRentalPeriod_List.API

        Private _taxCapitalGainPropertyRentalPeriod_SimpleList_IsInstantiated As Boolean
        Private _taxCapitalGainPropertyRentalPeriod_SimpleList As Common.DAL.Silos.TaxCapitalGainPropertyRentalPeriod_SimpleList.API


        Private _taxCharityContribution_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxCharityContribution has _CodeGen, _List and _SimpleList.
        ''' TaxReturn_USCharityContribution further down is a different pair.
        ''' </summary>
        Private _taxCharityContribution As Common.DAL.Silos.TaxCharityContribution.API

        Private _taxCharityContribution_CodeGen_IsInstantiated As Boolean
        Private _taxCharityContribution_CodeGen As Common.DAL.Silos.TaxCharityContribution_CodeGen.API

        Private _taxCharityContribution_List_IsInstantiated As Boolean
        Private _taxCharityContribution_List As Common.DAL.Silos.TaxCharityContribution_List.API

        Private _taxCharityContribution_SimpleList_IsInstantiated As Boolean
        Private _taxCharityContribution_SimpleList As Common.DAL.Silos.TaxCharityContribution_SimpleList.API

        Private _taxCompany_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxCompany has _List and _SimpleList but no _CodeGen. TaxReturn_NonUSCompany is a
        ''' separate TaxReturn variant.
        ''' </summary>
        Private _taxCompany As Common.DAL.Silos.TaxCompany.API

        Private _taxCompany_List_IsInstantiated As Boolean
        Private _taxCompany_List As Common.DAL.Silos.TaxCompany_List.API

        Private _taxCompany_SimpleList_IsInstantiated As Boolean
        Private _taxCompany_SimpleList As Common.DAL.Silos.TaxCompany_SimpleList.API

        Private _taxCreditStatus_IsInstantiated As Boolean
        Private _taxCreditStatus As Common.DAL.Silos.TaxCreditStatus.API

        Private _taxDependent_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxDependent, TaxDependentExpense and TaxDependentProvider are three stems. Each of them
        ''' has _CodeGen, _List and _SimpleList as separate pairs.
        ''' </summary>
        Private _taxDependent As Common.DAL.Silos.TaxDependent.API

        Private _taxDependent_CodeGen_IsInstantiated As Boolean
        Private _taxDependent_CodeGen As Common.DAL.Silos.TaxDependent_CodeGen.API

        Private _taxDependent_List_IsInstantiated As Boolean
        Private _taxDependent_List As Common.DAL.Silos.TaxDependent_List.API

        Private _taxDependent_SimpleList_IsInstantiated As Boolean
        Private _taxDependent_SimpleList As Common.DAL.Silos.TaxDependent_SimpleList.API

        Private _taxDependentExpense_IsInstantiated As Boolean
        Private _taxDependentExpense As Common.DAL.Silos.TaxDependentExpense.API

        Private _taxDependentExpense_CodeGen_IsInstantiated As Boolean
        Private _taxDependentExpense_CodeGen As Common.DAL.Silos.TaxDependentExpense_CodeGen.API

        Private _taxDependentExpense_List_IsInstantiated As Boolean
        Private _taxDependentExpense_List As Common.DAL.Silos.TaxDependentExpense_List.API

        Private _taxDependentExpense_SimpleList_IsInstantiated As Boolean
        Private _taxDependentExpense_SimpleList As Common.DAL.Silos.TaxDependentExpense_SimpleList.API

        Private _taxDependentProvider_IsInstantiated As Boolean
        Private _taxDependentProvider As Common.DAL.Silos.TaxDependentProvider.API

        Private _taxDependentProvider_CodeGen_IsInstantiated As Boolean
        Private _taxDependentProvider_CodeGen As Common.DAL.Silos.TaxDependentProvider_CodeGen.API

        Private _taxDependentProvider_List_IsInstantiated As Boolean
        Private _taxDependentProvider_List As Common.DAL.Silos.TaxDependentProvider_List.API

        Private _taxDependentProvider_SimpleList_IsInstantiated As Boolean
        Private _taxDependentProvider_SimpleList As Common.DAL.Silos.TaxDependentProvider_SimpleList.API

        Private _taxDependentProvider_TSJTypeCodeGen_IsInstantiated As Boolean
        ''' <summary>
        ''' TSJTypeCodeGen is one word in the stem, so this pair is separate from
        ''' _taxDependentProvider_CodeGen. The same form appears as TaxGift_TSJTypeCodeGen, and both
        ''' are apart from the standalone tSJType stem near the end.
        ''' </summary>
        Private _taxDependentProvider_TSJTypeCodeGen As Common.DAL.Silos.TaxDependentProvider_TSJTypeCodeGen.API

        Private _taxDividend_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxDividend has seven variants: _CodeGen plus NonUS and US, each with List and
        ''' SimpleList forms. TaxInterest further down repeats this exact layout in its own pairs.
        ''' </summary>
        Private _taxDividend As Common.DAL.Silos.TaxDividend.API

        Private _taxDividend_CodeGen_IsInstantiated As Boolean
        Private _taxDividend_CodeGen As Common.DAL.Silos.TaxDividend_CodeGen.API

        Private _taxDividend_NonUS_IsInstantiated As Boolean
        ''' <summary>
        ''' NonUS and US are separate stems. Each takes its own List and SimpleList pairs, so code
        ''' choosing between US and non-US must use the matching field, since these declarations
        ''' link nothing between them.
        ''' </summary>
        Private _taxDividend_NonUS As Common.DAL.Silos.TaxDividend_NonUS.API

        Private _taxDividend_NonUSList_IsInstantiated As Boolean
        Private _taxDividend_NonUSList As Common.DAL.Silos.TaxDividend_NonUSList.API

        Private _taxDividend_NonUSSimpleList_IsInstantiated As Boolean
        Private _taxDividend_NonUSSimpleList As Common.DAL.Silos.TaxDividend_NonUSSimpleList.API

        Private _taxDividend_US_IsInstantiated As Boolean
        Private _taxDividend_US As Common.DAL.Silos.TaxDividend_US.API

        Private _taxDividend_USList_IsInstantiated As Boolean
        Private _taxDividend_USList As Common.DAL.Silos.TaxDividend_USList.API

        Private _taxDividend_USSimpleList_IsInstantiated As Boolean
        Private _taxDividend_USSimpleList As Common.DAL.Silos.TaxDividend_USSimpleList.API

        Private _taxEmployer_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxEmployer and TaxEmployment below each have _CodeGen, _List and _SimpleList.
        ''' EmployerType above is a standalone stem with none of these.
        ''' </summary>
        Private _taxEmployer As Common.DAL.Silos.TaxEmployer.API

        Private _taxEmployer_CodeGen_IsInstantiated As Boolean
        Private _taxEmployer_CodeGen As Common.DAL.Silos.TaxEmployer_CodeGen.API

        Private _taxEmployer_List_IsInstantiated As Boolean
        Private _taxEmployer_List As Common.DAL.Silos.TaxEmployer_List.API

        Private _taxEmployer_SimpleList_IsInstantiated As Boolean
        Private _taxEmployer_SimpleList As Common.DAL.Silos.TaxEmployer_SimpleList.API

        Private _taxEmployment_IsInstantiated As Boolean
        Private _taxEmployment As Common.DAL.Silos.TaxEmployment.API

        Private _taxEmployment_CodeGen_IsInstantiated As Boolean
        Private _taxEmployment_CodeGen As Common.DAL.Silos.TaxEmployment_CodeGen.API

        Private _taxEmployment_List_IsInstantiated As Boolean
        Private _taxEmployment_List As Common.DAL.Silos.TaxEmployment_List.API

        Private _taxEmployment_SimpleList_IsInstantiated As Boolean
        Private _taxEmployment_SimpleList As Common.DAL.Silos.TaxEmployment_SimpleList.API

        Private _taxEmploymentStockOption_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxEmploymentStockOption has NonUS and US forms with List and SimpleList, but no
        ''' _CodeGen. It is a stem of its own, not a TaxEmployment variant.
        ''' </summary>
        Private _taxEmploymentStockOption As Common.DAL.Silos.TaxEmploymentStockOption.API

        Private _taxEmploymentStockOption_NonUS_IsInstantiated As Boolean
        Private _taxEmploymentStockOption_NonUS As Common.DAL.Silos.TaxEmploymentStockOption_NonUS.API

        Private _taxEmploymentStockOption_NonUSList_IsInstantiated As Boolean
        Private _taxEmploymentStockOption_NonUSList As Common.DAL.Silos.TaxEmploymentStockOption_NonUSList.API

        Private _taxEmploymentStockOption_NonUSSimpleList_IsInstantiated As Boolean
        Private _taxEmploymentStockOption_NonUSSimpleList As Common.DAL.Silos.TaxEmploymentStockOption_NonUSSimpleList.API

        Private _taxEmploymentStockOption_US_IsInstantiated As Boolean
        Private _taxEmploymentStockOption_US As Common.DAL.Silos.TaxEmploymentStockOption_US.API

        Private _taxEmploymentStockOption_USList_IsInstantiated As Boolean
        Private _taxEmploymentStockOption_USList As Common.DAL.Silos.TaxEmploymentStockOption_USList.API

        Private _taxEmploymentStockOption_USSimpleList_IsInstantiated As Boolean
        Private _taxEmploymentStockOption_USSimpleList As Common.DAL.Silos.TaxEmploymentStockOption_USSimpleList.API

        Private _taxExpense_IsInstantiated As Boolean
        ''' <summary>
        ''' The SimpleList names here carry Expense in the middle, as in
        ''' TaxExpense_USExpenseSimpleList, while the List names do not, as in TaxExpense_USList.
        ''' Copy each name exactly as written when reaching these pairs.
        ''' </summary>
        Private _taxExpense As Common.DAL.Silos.TaxExpense.API

        Private _taxExpense_FEIEExpenseSimpleList_IsInstantiated As Boolean
        Private _taxExpense_FEIEExpenseSimpleList As Common.DAL.Silos.TaxExpense_FEIEExpenseSimpleList.API

        Private _taxExpense_FEIEList_IsInstantiated As Boolean
        Private _taxExpense_FEIEList As Common.DAL.Silos.TaxExpense_FEIEList.API

        Private _taxExpense_NonUSExpenseSimpleList_IsInstantiated As Boolean
        Private _taxExpense_NonUSExpenseSimpleList As Common.DAL.Silos.TaxExpense_NonUSExpenseSimpleList.API

        Private _taxExpense_NonUSList_IsInstantiated As Boolean
        Private _taxExpense_NonUSList As Common.DAL.Silos.TaxExpense_NonUSList.API

        Private _taxExpense_USExpenseSimpleList_IsInstantiated As Boolean
        Private _taxExpense_USExpenseSimpleList As Common.DAL.Silos.TaxExpense_USExpenseSimpleList.API

        Private _taxExpense_USList_IsInstantiated As Boolean
        Private _taxExpense_USList As Common.DAL.Silos.TaxExpense_USList.API

        Private _taxFBAR_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxFBAR has four variants: _CalcTotals, _CodeGen, _List and _SimpleList. TaxReturn_FBAR
        ''' and TaxReturn_FBARAsset further down are TaxReturn variants.
        ''' </summary>
        Private _taxFBAR As Common.DAL.Silos.TaxFBAR.API


        Private _taxFBAR_CalcTotals_IsInstantiated As Boolean
        Private _taxFBAR_CalcTotals As Common.DAL.Silos.TaxFBAR_CalcTotals.API

        Private _taxFBAR_CodeGen_IsInstantiated As Boolean
        Private _taxFBAR_CodeGen As Common.DAL.Silos.TaxFBAR_CodeGen.API

        Private _taxFBAR_List_IsInstantiated As Boolean
        Private _taxFBAR_List As Common.DAL.Silos.TaxFBAR_List.API

        Private _taxFBAR_SimpleList_IsInstantiated As Boolean
        Private _taxFBAR_SimpleList As Common.DAL.Silos.TaxFBAR_SimpleList.API

        Private _taxFileBy_IsInstantiated As Boolean
        Private _taxFileBy As Common.DAL.Silos.TaxFileBy.API

        Private _taxGift_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxGift has eleven variants. FromCorp, FromPerson and ToPerson each appear with List and
        ''' SimpleList forms, plus _CodeGen and _TSJTypeCodeGen.
        ''' </summary>
        Private _taxGift As Common.DAL.Silos.TaxGift.API

        Private _taxGift_CodeGen_IsInstantiated As Boolean
        Private _taxGift_CodeGen As Common.DAL.Silos.TaxGift_CodeGen.API

        Private _taxGift_FromCorp_IsInstantiated As Boolean
        Private _taxGift_FromCorp As Common.DAL.Silos.TaxGift_FromCorp.API

        Private _taxGift_FromCorpList_IsInstantiated As Boolean
        Private _taxGift_FromCorpList As Common.DAL.Silos.TaxGift_FromCorpList.API

        Private _taxGift_FromCorpSimpleList_IsInstantiated As Boolean
        Private _taxGift_FromCorpSimpleList As Common.DAL.Silos.TaxGift_FromCorpSimpleList.API

        Private _taxGift_FromPerson_IsInstantiated As Boolean
        Private _taxGift_FromPerson As Common.DAL.Silos.TaxGift_FromPerson.API

        Private _taxGift_FromPersonList_IsInstantiated As Boolean
        Private _taxGift_FromPersonList As Common.DAL.Silos.TaxGift_FromPersonList.API

        Private _taxGift_FromPersonSimpleList_IsInstantiated As Boolean
        Private _taxGift_FromPersonSimpleList As Common.DAL.Silos.TaxGift_FromPersonSimpleList.API

        Private _taxGift_ToPerson_IsInstantiated As Boolean
        Private _taxGift_ToPerson As Common.DAL.Silos.TaxGift_ToPerson.API

        Private _taxGift_ToPersonList_IsInstantiated As Boolean
        Private _taxGift_ToPersonList As Common.DAL.Silos.TaxGift_ToPersonList.API

        Private _taxGift_ToPersonSimpleList_IsInstantiated As Boolean
        Private _taxGift_ToPersonSimpleList As Common.DAL.Silos.TaxGift_ToPersonSimpleList.API

        Private _taxGift_TSJTypeCodeGen_IsInstantiated As Boolean
        Private _taxGift_TSJTypeCodeGen As Common.DAL.Silos.TaxGift_TSJTypeCodeGen.API

        Private _taxHomeHistory_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxHomeHistory and TaxHousehold below each have _CodeGen, _List and _SimpleList.
        ''' TaxReturn_HomeHistory and TaxReturn_Household are other pairs.
        ''' </summary>
        Private _taxHomeHistory As Common.DAL.Silos.TaxHomeHistory.API

        Private _taxHomeHistory_CodeGen_IsInstantiated As Boolean
        Private _taxHomeHistory_CodeGen As Common.DAL.Silos.TaxHomeHistory_CodeGen.API

        Private _taxHomeHistory_List_IsInstantiated As Boolean
        Private _taxHomeHistory_List As Common.DAL.Silos.TaxHomeHistory_List.API

        Private _taxHomeHistory_SimpleList_IsInstantiated As Boolean
        Private _taxHomeHistory_SimpleList As Common.DAL.Silos.TaxHomeHistory_SimpleList.API

        Private _taxHousehold_IsInstantiated As Boolean
        Private _taxHousehold As Common.DAL.Silos.TaxHousehold.API

        Private _taxHousehold_CodeGen_IsInstantiated As Boolean
        Private _taxHousehold_CodeGen As Common.DAL.Silos.TaxHousehold_CodeGen.API

        Private _taxHousehold_List_IsInstantiated As Boolean
        Private _taxHousehold_List As Common.DAL.Silos.TaxHousehold_List.API

        Private _taxHousehold_SimpleList_IsInstantiated As Boolean
        Private _taxHousehold_SimpleList As Common.DAL.Silos.TaxHousehold_SimpleList.API

        Private _taxInterest_IsInstantiated As Boolean
        Private _taxInterest As Common.DAL.Silos.TaxInterest.API

        Private _taxInterest_CodeGen_IsInstantiated As Boolean
        Private _taxInterest_CodeGen As Common.DAL.Silos.TaxInterest_CodeGen.API

        Private _taxInterest_NonUS_IsInstantiated As Boolean
        Private _taxInterest_NonUS As Common.DAL.Silos.TaxInterest_NonUS.API

        Private _taxInterest_NonUSList_IsInstantiated As Boolean
        Private _taxInterest_NonUSList As Common.DAL.Silos.TaxInterest_NonUSList.API

        Private _taxInterest_NonUSSimpleList_IsInstantiated As Boolean
        Private _taxInterest_NonUSSimpleList As Common.DAL.Silos.TaxInterest_NonUSSimpleList.API

        Private _taxInterest_US_IsInstantiated As Boolean
        Private _taxInterest_US As Common.DAL.Silos.TaxInterest_US.API

        Private _taxInterest_USList_IsInstantiated As Boolean
        Private _taxInterest_USList As Common.DAL.Silos.TaxInterest_USList.API

        Private _taxInterest_USSimpleList_IsInstantiated As Boolean
        Private _taxInterest_USSimpleList As Common.DAL.Silos.TaxInterest_USSimpleList.API

        Private _taxIRAContribution_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxIRAContribution lowers to taxIRAContribution, keeping IRA in capitals. IRAType, where
        ''' IRA starts the name, lowers to iRAType instead.
        ''' </summary>
        Private _taxIRAContribution As Common.DAL.Silos.TaxIRAContribution.API

        Private _taxIRAContribution_CodeGen_IsInstantiated As Boolean
        Private _taxIRAContribution_CodeGen As Common.DAL.Silos.TaxIRAContribution_CodeGen.API

        Private _taxIRAContribution_List_IsInstantiated As Boolean
        Private _taxIRAContribution_List As Common.DAL.Silos.TaxIRAContribution_List.API

        Private _taxIRAContribution_SimpleList_IsInstantiated As Boolean
        Private _taxIRAContribution_SimpleList As Common.DAL.Silos.TaxIRAContribution_SimpleList.API

        Private _taxPayment_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxPayment has fourteen variants and no plain _US or _CodeGen pair. Its US pairs are
        ''' split into USState pairs and four CodeGen names that carry their own words: USEstimate,
        ''' USExtension, USStatePriorYearBalance and USStateRefund.
        ''' </summary>
        Private _taxPayment As Common.DAL.Silos.TaxPayment.API

        Private _taxPayment_IRS_IsInstantiated As Boolean
        Private _taxPayment_IRS As Common.DAL.Silos.TaxPayment_IRS.API

        Private _taxPayment_IRSList_IsInstantiated As Boolean
        Private _taxPayment_IRSList As Common.DAL.Silos.TaxPayment_IRSList.API

        Private _taxPayment_IRSSimpleList_IsInstantiated As Boolean
        Private _taxPayment_IRSSimpleList As Common.DAL.Silos.TaxPayment_IRSSimpleList.API

        Private _taxPayment_NonUS_IsInstantiated As Boolean
        Private _taxPayment_NonUS As Common.DAL.Silos.TaxPayment_NonUS.API

        Private _taxPayment_NonUSList_IsInstantiated As Boolean
        Private _taxPayment_NonUSList As Common.DAL.Silos.TaxPayment_NonUSList.API

        Private _taxPayment_NonUSSimpleList_IsInstantiated As Boolean
        Private _taxPayment_NonUSSimpleList As Common.DAL.Silos.TaxPayment_NonUSSimpleList.API

        Private _taxPayment_USEstimateCodeGen_IsInstantiated As Boolean
        Private _taxPayment_USEstimateCodeGen As Common.DAL.Silos.TaxPayment_USEstimateCodeGen.API

        Private _taxPayment_USExtensionCodeGen_IsInstantiated As Boolean
        Private _taxPayment_USExtensionCodeGen As Common.DAL.Silos.TaxPayment_USExtensionCodeGen.API

        Private _taxPayment_USState_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxPayment_USState is a TaxPayment variant and shares nothing with the standalone
        ''' _uSState pair near the end. Here USState follows an underscore and keeps its capital U.
        ''' </summary>
        Private _taxPayment_USState As Common.DAL.Silos.TaxPayment_USState.API

        Private _taxPayment_USStateList_IsInstantiated As Boolean
        Private _taxPayment_USStateList As Common.DAL.Silos.TaxPayment_USStateList.API

        Private _taxPayment_USStatePriorYearBalanceCodeGen_IsInstantiated As Boolean
        Private _taxPayment_USStatePriorYearBalanceCodeGen As Common.DAL.Silos.TaxPayment_USStatePriorYearBalanceCodeGen.API

        Private _taxPayment_USStateRefundCodeGen_IsInstantiated As Boolean
        Private _taxPayment_USStateRefundCodeGen As Common.DAL.Silos.TaxPayment_USStateRefundCodeGen.API

        Private _taxPayment_USStateSimpleList_IsInstantiated As Boolean
        Private _taxPayment_USStateSimpleList As Common.DAL.Silos.TaxPayment_USStateSimpleList.API

        Private _taxPaymentType_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxPaymentType is a stem of its own, not a TaxPayment variant. No underscore follows
        ''' TaxPayment in its type name.
        ''' </summary>
        Private _taxPaymentType As Common.DAL.Silos.TaxPaymentType.API

        Private _taxPeriod_IsInstantiated As Boolean
        Private _taxPeriod As Common.DAL.Silos.TaxPeriod.API

        Private _taxPFIC_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxPFIC has _CalcTotals, _List and _SimpleList. TaxPFICSale is a separate stem with
        ''' _List and _SimpleList only.
        ''' </summary>
        Private _taxPFIC As Common.DAL.Silos.TaxPFIC.API

        Private _taxPFIC_CalcTotals_IsInstantiated As Boolean
        Private _taxPFIC_CalcTotals As Common.DAL.Silos.TaxPFIC_CalcTotals.API


        Private _taxPFIC_List_IsInstantiated As Boolean
        Private _taxPFIC_List As Common.DAL.Silos.TaxPFIC_List.API

        Private _taxPFIC_SimpleList_IsInstantiated As Boolean
        Private _taxPFIC_SimpleList As Common.DAL.Silos.TaxPFIC_SimpleList.API

        Private _taxPFICSale_IsInstantiated As Boolean
        Private _taxPFICSale As Common.DAL.Silos.TaxPFICSale.API

        Private _taxPFICSale_List_IsInstantiated As Boolean
        Private _taxPFICSale_List As Common.DAL.Silos.TaxPFICSale_List.API

        Private _taxPFICSale_SimpleList_IsInstantiated As Boolean
        Private _taxPFICSale_SimpleList As Common.DAL.Silos.TaxPFICSale_SimpleList.API

        Private _taxPreferredSavingsAccountType_IsInstantiated As Boolean
        Private _taxPreferredSavingsAccountType As Common.DAL.Silos.TaxPreferredSavingsAccountType.API

        Private _taxProperty_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxProperty has _GridList where most neighbours have _List, and TaxPropertyExpense has
        ''' both _FullList and _List. Match the exact suffix, since this region declares no
        ''' _taxProperty_List pair.
        ''' </summary>
        Private _taxProperty As Common.DAL.Silos.TaxProperty.API

        Private _taxProperty_CodeGen_IsInstantiated As Boolean
        Private _taxProperty_CodeGen As Common.DAL.Silos.TaxProperty_CodeGen.API

        Private _taxProperty_GridList_IsInstantiated As Boolean
        Private _taxProperty_GridList As Common.DAL.Silos.TaxProperty_GridList.API

        Private _taxProperty_SimpleList_IsInstantiated As Boolean
        Private _taxProperty_SimpleList As Common.DAL.Silos.TaxProperty_SimpleList.API

        Private _taxPropertyExpense_IsInstantiated As Boolean
        Private _taxPropertyExpense As Common.DAL.Silos.TaxPropertyExpense.API

        Private _taxPropertyExpense_CodeGen_IsInstantiated As Boolean
        Private _taxPropertyExpense_CodeGen As Common.DAL.Silos.TaxPropertyExpense_CodeGen.API

        Private _taxPropertyExpense_FullList_IsInstantiated As Boolean
        Private _taxPropertyExpense_FullList As Common.DAL.Silos.TaxPropertyExpense_FullList.API

        Private _taxPropertyExpense_List_IsInstantiated As Boolean
        Private _taxPropertyExpense_List As Common.DAL.Silos.TaxPropertyExpense_List.API

        Private _taxPropertyImprovement_IsInstantiated As Boolean
        Private _taxPropertyImprovement As Common.DAL.Silos.TaxPropertyImprovement.API

        Private _taxPropertyImprovement_CodeGen_IsInstantiated As Boolean
        Private _taxPropertyImprovement_CodeGen As Common.DAL.Silos.TaxPropertyImprovement_CodeGen.API

        Private _taxPropertyImprovement_List_IsInstantiated As Boolean
        Private _taxPropertyImprovement_List As Common.DAL.Silos.TaxPropertyImprovement_List.API

        Private _taxPropertyImprovement_SimpleList_IsInstantiated As Boolean
        Private _taxPropertyImprovement_SimpleList As Common.DAL.Silos.TaxPropertyImprovement_SimpleList.API

        Private _taxRelationship_IsInstantiated As Boolean
        Private _taxRelationship As Common.DAL.Silos.TaxRelationship.API

        Private _taxReturn_IsInstantiated As Boolean
        ''' <summary>
        ''' _taxReturn heads the longest run of underscore variants in this region. Every TaxReturn_
        ''' name that follows is a separate pair, and the TaxReturnComplexity, TaxReturnFile and
        ''' TaxReturnType stems at the end of the run are not variants.
        ''' </summary>
        Private _taxReturn As Common.DAL.Silos.TaxReturn.API

        Private _taxReturn_AdvanceChildTaxCredit_IsInstantiated As Boolean
        Private _taxReturn_AdvanceChildTaxCredit As Common.DAL.Silos.TaxReturn_AdvanceChildTaxCredit.API

        Private _taxReturn_AlimonyPaid_IsInstantiated As Boolean
        ''' <summary>
        ''' AlimonyPaid and AlimonyReceived are TaxReturn variants. TaxAlimony_Paid and
        ''' TaxAlimony_Received above are separate pairs under another base.
        ''' </summary>
        Private _taxReturn_AlimonyPaid As Common.DAL.Silos.TaxReturn_AlimonyPaid.API

        Private _taxReturn_AlimonyReceived_IsInstantiated As Boolean
        Private _taxReturn_AlimonyReceived As Common.DAL.Silos.TaxReturn_AlimonyReceived.API

        Private _taxReturn_BankAccount_IsInstantiated As Boolean
        Private _taxReturn_BankAccount As Common.DAL.Silos.TaxReturn_BankAccount.API

        Private _taxReturn_BFR_IsInstantiated As Boolean
        Private _taxReturn_BFR As Common.DAL.Silos.TaxReturn_BFR.API

        Private _taxReturn_CalcTotals_IsInstantiated As Boolean
        Private _taxReturn_CalcTotals As Common.DAL.Silos.TaxReturn_CalcTotals.API

        Private _taxReturn_Cancel_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturn_Cancel and DBSchedule_Cancel share a suffix under different bases. They are
        ''' separate pairs.
        ''' </summary>
        Private _taxReturn_Cancel As Common.DAL.Silos.TaxReturn_Cancel.API

        Private _taxReturn_CapitalGainProperty_IsInstantiated As Boolean
        Private _taxReturn_CapitalGainProperty As Common.DAL.Silos.TaxReturn_CapitalGainProperty.API

        Private _taxReturn_CapitalGainPropertyImprovement_IsInstantiated As Boolean
        Private _taxReturn_CapitalGainPropertyImprovement As Common.DAL.Silos.TaxReturn_CapitalGainPropertyImprovement.API

        Private _taxReturn_CapitalGainPropertyRentalPeriod_IsInstantiated As Boolean
        Private _taxReturn_CapitalGainPropertyRentalPeriod As Common.DAL.Silos.TaxReturn_CapitalGainPropertyRentalPeriod.API

        Private _taxReturn_Client_IsInstantiated As Boolean
        Private _taxReturn_Client As Common.DAL.Silos.TaxReturn_Client.API

        Private _taxReturn_Commit_IsInstantiated As Boolean
        Private _taxReturn_Commit As Common.DAL.Silos.TaxReturn_Commit.API

        Private _taxReturn_Complete_IsInstantiated As Boolean
        Private _taxReturn_Complete As Common.DAL.Silos.TaxReturn_Complete.API

        Private _taxReturn_Confirm_IsInstantiated As Boolean
        Private _taxReturn_Confirm As Common.DAL.Silos.TaxReturn_Confirm.API

        Private _taxReturn_ConsentEmailSentDateTime_IsInstantiated As Boolean
        ''' <summary>
        ''' ConsentEmailSentDateTime and IsConsentEmailRequired further down are two TaxReturn
        ''' variants with separate flags. Creating one leaves the other False.
        ''' </summary>
        Private _taxReturn_ConsentEmailSentDateTime As Common.DAL.Silos.TaxReturn_ConsentEmailSentDateTime.API

        Private _taxReturn_Copy_IsInstantiated As Boolean
        Private _taxReturn_Copy As Common.DAL.Silos.TaxReturn_Copy.API

        Private _taxReturn_CopyFromList_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturn_CopyFromList is its own pair, separate from TaxReturn_Copy just above, even
        ''' though its name begins with Copy.
        ''' </summary>
        Private _taxReturn_CopyFromList As Common.DAL.Silos.TaxReturn_CopyFromList.API


        Private _taxReturn_CorrespondenceAddress_IsInstantiated As Boolean
        ''' <summary>
        ''' CorrespondenceAddress and ResidentialAddress are two TaxReturn variants. The Address
        ''' stem near the top is separate from both.
        ''' </summary>
        Private _taxReturn_CorrespondenceAddress As Common.DAL.Silos.TaxReturn_CorrespondenceAddress.API

        Private _taxReturn_DataSubmissionReport_IsInstantiated As Boolean
        Private _taxReturn_DataSubmissionReport As Common.DAL.Silos.TaxReturn_DataSubmissionReport.API

        Private _taxReturn_DataSubmissionReportRequired_IsInstantiated As Boolean
        ''' <summary>
        ''' DataSubmissionReport and DataSubmissionReportRequired differ only by the Required
        ''' ending. They are two pairs filled independently.
        ''' </summary>
        Private _taxReturn_DataSubmissionReportRequired As Common.DAL.Silos.TaxReturn_DataSubmissionReportRequired.API

        Private _taxReturn_DateLeftUS_IsInstantiated As Boolean
        Private _taxReturn_DateLeftUS As Common.DAL.Silos.TaxReturn_DateLeftUS.API

        Private _taxReturn_Dependent_IsInstantiated As Boolean
        Private _taxReturn_Dependent As Common.DAL.Silos.TaxReturn_Dependent.API

        Private _taxReturn_DependentExpense_IsInstantiated As Boolean
        Private _taxReturn_DependentExpense As Common.DAL.Silos.TaxReturn_DependentExpense.API

        Private _taxReturn_EducationExpense_IsInstantiated As Boolean
        Private _taxReturn_EducationExpense As Common.DAL.Silos.TaxReturn_EducationExpense.API

        Private _taxReturn_Expenses_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturn_Expenses ends in s and is a separate pair from TaxReturn_EducationExpense and
        ''' from the TaxExpense stem above.
        ''' </summary>
        Private _taxReturn_Expenses As Common.DAL.Silos.TaxReturn_Expenses.API

        Private _taxReturn_FATCAAsset_IsInstantiated As Boolean
        ''' <summary>
        ''' FATCAAsset, FBAR and FBARAsset are three TaxReturn variants with overlapping words. Each
        ''' has its own flag.
        ''' </summary>
        Private _taxReturn_FATCAAsset As Common.DAL.Silos.TaxReturn_FATCAAsset.API

        Private _taxReturn_FBAR_IsInstantiated As Boolean
        Private _taxReturn_FBAR As Common.DAL.Silos.TaxReturn_FBAR.API

        Private _taxReturn_FBARAsset_IsInstantiated As Boolean
        Private _taxReturn_FBARAsset As Common.DAL.Silos.TaxReturn_FBARAsset.API

        Private _taxReturn_FEIE_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturn_FEIE and TaxReturn_FEIEExpense are separate from TaxExpense_FEIEList and
        ''' TaxExpense_FEIEExpenseSimpleList above.
        ''' </summary>
        Private _taxReturn_FEIE As Common.DAL.Silos.TaxReturn_FEIE.API

        Private _taxReturn_FEIEExpense_IsInstantiated As Boolean
        Private _taxReturn_FEIEExpense As Common.DAL.Silos.TaxReturn_FEIEExpense.API

        Private _taxReturn_Filing_IsInstantiated As Boolean
        Private _taxReturn_Filing As Common.DAL.Silos.TaxReturn_Filing.API

        Private _taxReturn_FrontloadChecklistReport_IsInstantiated As Boolean
        Private _taxReturn_FrontloadChecklistReport As Common.DAL.Silos.TaxReturn_FrontloadChecklistReport.API

        Private _taxReturn_Gift_IsInstantiated As Boolean
        Private _taxReturn_Gift As Common.DAL.Silos.TaxReturn_Gift.API

        Private _taxReturn_Health_IsInstantiated As Boolean
        Private _taxReturn_Health As Common.DAL.Silos.TaxReturn_Health.API

        Private _taxReturn_HomeHistory_IsInstantiated As Boolean
        Private _taxReturn_HomeHistory As Common.DAL.Silos.TaxReturn_HomeHistory.API

        Private _taxReturn_Household_IsInstantiated As Boolean
        Private _taxReturn_Household As Common.DAL.Silos.TaxReturn_Household.API

        Private _taxReturn_HSAContribution_IsInstantiated As Boolean
        ''' <summary>
        ''' HSAContribution and HSADistribution are separate TaxReturn variants that keep HSA in
        ''' capitals. HSACoverageType above is a different stem.
        ''' </summary>
        Private _taxReturn_HSAContribution As Common.DAL.Silos.TaxReturn_HSAContribution.API


        Private _taxReturn_HSADistribution_IsInstantiated As Boolean
        Private _taxReturn_HSADistribution As Common.DAL.Silos.TaxReturn_HSADistribution.API


        Private _taxReturn_IPPIN_IsInstantiated As Boolean
        Private _taxReturn_IPPIN As Common.DAL.Silos.TaxReturn_IPPIN.API

        Private _taxReturn_IRAAccount_IsInstantiated As Boolean
        Private _taxReturn_IRAAccount As Common.DAL.Silos.TaxReturn_IRAAccount.API

        Private _taxReturn_IRSConsent1_IsInstantiated As Boolean
        ''' <summary>
        ''' IRSConsent1 and IRSConsent2 differ only in the final digit. The digit is part of each
        ''' stem, so the flag must be read with the digit that matches.
        ''' </summary>
        Private _taxReturn_IRSConsent1 As Common.DAL.Silos.TaxReturn_IRSConsent1.API

        Private _taxReturn_IRSConsent2_IsInstantiated As Boolean
        Private _taxReturn_IRSConsent2 As Common.DAL.Silos.TaxReturn_IRSConsent2.API


        Private _taxReturn_IRSStimulusPayment_IsInstantiated As Boolean
        Private _taxReturn_IRSStimulusPayment As Common.DAL.Silos.TaxReturn_IRSStimulusPayment.API

        Private _taxReturn_ISA_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturn_ISA is a TaxReturn variant. ISAType above is a standalone stem, and the two
        ''' share no flag.
        ''' </summary>
        Private _taxReturn_ISA As Common.DAL.Silos.TaxReturn_ISA.API

        Private _taxReturn_IsConfirmNotification_IsInstantiated As Boolean
        Private _taxReturn_IsConfirmNotification As Common.DAL.Silos.TaxReturn_IsConfirmNotification.API

        Private _taxReturn_IsConsentEmailRequired_IsInstantiated As Boolean
        Private _taxReturn_IsConsentEmailRequired As Common.DAL.Silos.TaxReturn_IsConsentEmailRequired.API

        Private _taxReturn_LastTaxFileYear_IsInstantiated As Boolean
        Private _taxReturn_LastTaxFileYear As Common.DAL.Silos.TaxReturn_LastTaxFileYear.API

        Private _taxReturn_LifeInsurance_IsInstantiated As Boolean
        Private _taxReturn_LifeInsurance As Common.DAL.Silos.TaxReturn_LifeInsurance.API

        Private _taxReturn_List_IsInstantiated As Boolean
        ''' <summary>
        ''' List, Main, Simple, WebList and WinScreenList are all separate TaxReturn variants. None
        ''' of them is filled by filling another.
        ''' </summary>
        Private _taxReturn_List As Common.DAL.Silos.TaxReturn_List.API

        Private _taxReturn_Main_IsInstantiated As Boolean
        Private _taxReturn_Main As Common.DAL.Silos.TaxReturn_Main.API


        Private _taxReturn_MaritalStatus_IsInstantiated As Boolean
        Private _taxReturn_MaritalStatus As Common.DAL.Silos.TaxReturn_MaritalStatus.API

        Private _taxReturn_Nationality_IsInstantiated As Boolean
        Private _taxReturn_Nationality As Common.DAL.Silos.TaxReturn_Nationality.API

        Private _taxReturn_NonUSCapitalGainNonProperty_IsInstantiated As Boolean
        ''' <summary>
        ''' NonUS and US forms of the same TaxReturn section come as separate pairs declared apart,
        ''' such as NonUSCapitalGainNonProperty here and USCapitalGainNonProperty further down.
        ''' </summary>
        Private _taxReturn_NonUSCapitalGainNonProperty As Common.DAL.Silos.TaxReturn_NonUSCapitalGainNonProperty.API

        Private _taxReturn_NonUSCompany_IsInstantiated As Boolean
        Private _taxReturn_NonUSCompany As Common.DAL.Silos.TaxReturn_NonUSCompany.API

        Private _taxReturn_NonUSDividend_IsInstantiated As Boolean
        Private _taxReturn_NonUSDividend As Common.DAL.Silos.TaxReturn_NonUSDividend.API

        Private _taxReturn_NonUSEmployerPension_IsInstantiated As Boolean
        Private _taxReturn_NonUSEmployerPension As Common.DAL.Silos.TaxReturn_NonUSEmployerPension.API

        Private _taxReturn_NonUSEmployment_IsInstantiated As Boolean
        ''' <summary>
        ''' NonUSEmployment and NonUSEmploymentIncome are two pairs. The US side has only
        ''' TaxReturn_USEmploymentIncome and TaxReturn_USEmploymentStockOption, with no plain
        ''' USEmployment pair.
        ''' </summary>
        Private _taxReturn_NonUSEmployment As Common.DAL.Silos.TaxReturn_NonUSEmployment.API

        Private _taxReturn_NonUSEmploymentIncome_IsInstantiated As Boolean
        Private _taxReturn_NonUSEmploymentIncome As Common.DAL.Silos.TaxReturn_NonUSEmploymentIncome.API

        Private _taxReturn_NonUSEmploymentStockOption_IsInstantiated As Boolean
        Private _taxReturn_NonUSEmploymentStockOption As Common.DAL.Silos.TaxReturn_NonUSEmploymentStockOption.API


        Private _taxReturn_NonUSFund_IsInstantiated As Boolean
        Private _taxReturn_NonUSFund As Common.DAL.Silos.TaxReturn_NonUSFund.API


        Private _taxReturn_NonUSInterest_IsInstantiated As Boolean
        Private _taxReturn_NonUSInterest As Common.DAL.Silos.TaxReturn_NonUSInterest.API

        Private _taxReturn_NonUSPartnership_IsInstantiated As Boolean
        Private _taxReturn_NonUSPartnership As Common.DAL.Silos.TaxReturn_NonUSPartnership.API

        Private _taxReturn_NonUSPrivatePension_IsInstantiated As Boolean
        Private _taxReturn_NonUSPrivatePension As Common.DAL.Silos.TaxReturn_NonUSPrivatePension.API

        Private _taxReturn_NonUSSelfEmployment_IsInstantiated As Boolean
        ''' <summary>
        ''' NonUSSelfEmployment, NonUSSelfEmploymentExpense and NonUSSelfEmploymentVehicle mirror
        ''' the three USSelfEmployment pairs further down. All six are separate.
        ''' </summary>
        Private _taxReturn_NonUSSelfEmployment As Common.DAL.Silos.TaxReturn_NonUSSelfEmployment.API

        Private _taxReturn_NonUSSelfEmploymentExpense_IsInstantiated As Boolean
        Private _taxReturn_NonUSSelfEmploymentExpense As Common.DAL.Silos.TaxReturn_NonUSSelfEmploymentExpense.API

        Private _taxReturn_NonUSSelfEmploymentVehicle_IsInstantiated As Boolean
        Private _taxReturn_NonUSSelfEmploymentVehicle As Common.DAL.Silos.TaxReturn_NonUSSelfEmploymentVehicle.API

        Private _taxReturn_NonUSTaxPaid_IsInstantiated As Boolean
        ''' <summary>
        ''' NonUSTaxPaid and USTaxPaid further down are separate pairs. NonUSTrust and NonUSFund
        ''' have no US counterpart in this region.
        ''' </summary>
        Private _taxReturn_NonUSTaxPaid As Common.DAL.Silos.TaxReturn_NonUSTaxPaid.API

        Private _taxReturn_NonUSTrust_IsInstantiated As Boolean
        Private _taxReturn_NonUSTrust As Common.DAL.Silos.TaxReturn_NonUSTrust.API


        Private _taxReturn_NonUSUnemploymentBenefit_IsInstantiated As Boolean
        ''' <summary>
        ''' NonUSUnemploymentBenefit and USUnemploymentBenefit are TaxReturn variants.
        ''' TaxUnemploymentBenefit near the end is a separate stem.
        ''' </summary>
        Private _taxReturn_NonUSUnemploymentBenefit As Common.DAL.Silos.TaxReturn_NonUSUnemploymentBenefit.API


        Private _taxReturn_OtherInfo_IsInstantiated As Boolean
        Private _taxReturn_OtherInfo As Common.DAL.Silos.TaxReturn_OtherInfo.API

        Private _taxReturn_PFIC_IsInstantiated As Boolean
        Private _taxReturn_PFIC As Common.DAL.Silos.TaxReturn_PFIC.API

        Private _taxReturn_PFICSale_IsInstantiated As Boolean
        Private _taxReturn_PFICSale As Common.DAL.Silos.TaxReturn_PFICSale.API

        Private _taxReturn_ProformaPendingList_IsInstantiated As Boolean
        Private _taxReturn_ProformaPendingList As Common.DAL.Silos.TaxReturn_ProformaPendingList.API

        Private _taxReturn_PropertyExpense_IsInstantiated As Boolean
        ''' <summary>
        ''' PropertyExpense, PropertyImprovement and PropertyIncome are TaxReturn variants.
        ''' TaxPropertyExpense and TaxPropertyImprovement above are separate stems.
        ''' </summary>
        Private _taxReturn_PropertyExpense As Common.DAL.Silos.TaxReturn_PropertyExpense.API

        Private _taxReturn_PropertyImprovement_IsInstantiated As Boolean
        Private _taxReturn_PropertyImprovement As Common.DAL.Silos.TaxReturn_PropertyImprovement.API

        Private _taxReturn_PropertyIncome_IsInstantiated As Boolean
        Private _taxReturn_PropertyIncome As Common.DAL.Silos.TaxReturn_PropertyIncome.API

        Private _taxReturn_QualifiedHealthPlan_IsInstantiated As Boolean
        Private _taxReturn_QualifiedHealthPlan As Common.DAL.Silos.TaxReturn_QualifiedHealthPlan.API

        Private _taxReturn_QuestionScreen_IsInstantiated As Boolean
        ''' <summary>
        ''' QuestionScreen, QuestionScreenCount and QuestionSet are TaxReturn variants. They are
        ''' separate from the standalone QuestionScreen and QuestionSet stems and from
        ''' TaxReturn_ValidQuestionSet.
        ''' </summary>
        Private _taxReturn_QuestionScreen As Common.DAL.Silos.TaxReturn_QuestionScreen.API

        Private _taxReturn_QuestionScreenCount_IsInstantiated As Boolean
        Private _taxReturn_QuestionScreenCount As Common.DAL.Silos.TaxReturn_QuestionScreenCount.API

        Private _taxReturn_QuestionSet_IsInstantiated As Boolean
        Private _taxReturn_QuestionSet As Common.DAL.Silos.TaxReturn_QuestionSet.API

        Private _taxReturn_ReadyToSendToCCH_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturn_ReadyToSendToCCH and Client_ReadyToSendToCCH share a name under different
        ''' bases. TaxReturn_ResetCCHExport below is another separate pair.
        ''' </summary>
        Private _taxReturn_ReadyToSendToCCH As Common.DAL.Silos.TaxReturn_ReadyToSendToCCH.API

        Private _taxReturn_ResetCCHExport_IsInstantiated As Boolean
        Private _taxReturn_ResetCCHExport As Common.DAL.Silos.TaxReturn_ResetCCHExport.API

        Private _taxReturn_ResidentialAddress_IsInstantiated As Boolean
        Private _taxReturn_ResidentialAddress As Common.DAL.Silos.TaxReturn_ResidentialAddress.API

        Private _taxReturn_Search_IsInstantiated As Boolean
        Private _taxReturn_Search As Common.DAL.Silos.TaxReturn_Search.API

        Private _taxReturn_Simple_IsInstantiated As Boolean
        Private _taxReturn_Simple As Common.DAL.Silos.TaxReturn_Simple.API

        Private _taxReturn_SIPP_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturn_SIPP keeps SIPP in capitals after the underscore. It is unrelated to the
        ''' sIPType stem.
        ''' </summary>
        Private _taxReturn_SIPP As Common.DAL.Silos.TaxReturn_SIPP.API

        Private _taxReturn_Start_IsInstantiated As Boolean
        Private _taxReturn_Start As Common.DAL.Silos.TaxReturn_Start.API

        Private _taxReturn_StateFiling_IsInstantiated As Boolean
        ''' <summary>
        ''' StateFiling and StateFilingIdentity are TaxReturn variants. TaxStateFiling near the end
        ''' is a separate stem with its own _List and _SimpleList.
        ''' </summary>
        Private _taxReturn_StateFiling As Common.DAL.Silos.TaxReturn_StateFiling.API

        Private _taxReturn_StateFilingIdentity_IsInstantiated As Boolean
        Private _taxReturn_StateFilingIdentity As Common.DAL.Silos.TaxReturn_StateFilingIdentity.API

        Private _taxReturn_SubTitleList_IsInstantiated As Boolean
        Private _taxReturn_SubTitleList As Common.DAL.Silos.TaxReturn_SubTitleList.API

        Private _taxReturn_TermsConsent_IsInstantiated As Boolean
        ''' <summary>
        ''' TermsConsent here and EngagementLetter_TermsSent above use similar words but are pairs
        ''' under different bases.
        ''' </summary>
        Private _taxReturn_TermsConsent As Common.DAL.Silos.TaxReturn_TermsConsent.API

        Private _taxReturn_UpdateName_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturn_UpdateName and Client_UpdateName are separate pairs. Setting up one leaves the
        ''' other's flag False.
        ''' </summary>
        Private _taxReturn_UpdateName As Common.DAL.Silos.TaxReturn_UpdateName.API


        Private _taxReturn_USCapitalGainNonProperty_IsInstantiated As Boolean
        Private _taxReturn_USCapitalGainNonProperty As Common.DAL.Silos.TaxReturn_USCapitalGainNonProperty.API

        Private _taxReturn_USCharityContribution_IsInstantiated As Boolean
        Private _taxReturn_USCharityContribution As Common.DAL.Silos.TaxReturn_USCharityContribution.API

        Private _taxReturn_USDividend_IsInstantiated As Boolean
        Private _taxReturn_USDividend As Common.DAL.Silos.TaxReturn_USDividend.API

        Private _taxReturn_USEmploymentIncome_IsInstantiated As Boolean
        Private _taxReturn_USEmploymentIncome As Common.DAL.Silos.TaxReturn_USEmploymentIncome.API

        Private _taxReturn_USEmploymentStockOption_IsInstantiated As Boolean
        Private _taxReturn_USEmploymentStockOption As Common.DAL.Silos.TaxReturn_USEmploymentStockOption.API


        Private _taxReturn_USGovtPayment_IsInstantiated As Boolean
        ''' <summary>
        ''' USGovtPayment, USRetirement, USStudentLoan and USTravel have no NonUS counterpart in
        ''' this region. USTravel is separate from the TaxTrip stem.
        ''' </summary>
        Private _taxReturn_USGovtPayment As Common.DAL.Silos.TaxReturn_USGovtPayment.API

        Private _taxReturn_USInterest_IsInstantiated As Boolean
        Private _taxReturn_USInterest As Common.DAL.Silos.TaxReturn_USInterest.API

        Private _taxReturn_USPartnership_IsInstantiated As Boolean
        Private _taxReturn_USPartnership As Common.DAL.Silos.TaxReturn_USPartnership.API

        Private _taxReturn_USProperty_IsInstantiated As Boolean
        Private _taxReturn_USProperty As Common.DAL.Silos.TaxReturn_USProperty.API


        Private _taxReturn_USRetirement_IsInstantiated As Boolean
        Private _taxReturn_USRetirement As Common.DAL.Silos.TaxReturn_USRetirement.API

        Private _taxReturn_USSelfEmployment_IsInstantiated As Boolean
        Private _taxReturn_USSelfEmployment As Common.DAL.Silos.TaxReturn_USSelfEmployment.API

        Private _taxReturn_USSelfEmploymentExpense_IsInstantiated As Boolean
        Private _taxReturn_USSelfEmploymentExpense As Common.DAL.Silos.TaxReturn_USSelfEmploymentExpense.API

        Private _taxReturn_USSelfEmploymentVehicle_IsInstantiated As Boolean
        Private _taxReturn_USSelfEmploymentVehicle As Common.DAL.Silos.TaxReturn_USSelfEmploymentVehicle.API

        Private _taxReturn_USStudentLoan_IsInstantiated As Boolean
        Private _taxReturn_USStudentLoan As Common.DAL.Silos.TaxReturn_USStudentLoan.API

        Private _taxReturn_USTaxPaid_IsInstantiated As Boolean
        Private _taxReturn_USTaxPaid As Common.DAL.Silos.TaxReturn_USTaxPaid.API

        Private _taxReturn_USTravel_IsInstantiated As Boolean
        Private _taxReturn_USTravel As Common.DAL.Silos.TaxReturn_USTravel.API

        Private _taxReturn_USUnemploymentBenefit_IsInstantiated As Boolean
        Private _taxReturn_USUnemploymentBenefit As Common.DAL.Silos.TaxReturn_USUnemploymentBenefit.API

        Private _taxReturn_ValidQuestionSet_IsInstantiated As Boolean
        Private _taxReturn_ValidQuestionSet As Common.DAL.Silos.TaxReturn_ValidQuestionSet.API

        Private _taxReturn_VirtualCurrency_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturn_VirtualCurrency is a TaxReturn variant. Currency and CurrencySeries near the
        ''' top are unrelated stems.
        ''' </summary>
        Private _taxReturn_VirtualCurrency As Common.DAL.Silos.TaxReturn_VirtualCurrency.API

        Private _taxReturn_WebList_IsInstantiated As Boolean
        Private _taxReturn_WebList As Common.DAL.Silos.TaxReturn_WebList.API

        Private _taxReturn_WinScreenList_IsInstantiated As Boolean
        Private _taxReturn_WinScreenList As Common.DAL.Silos.TaxReturn_WinScreenList.API

        Private _taxReturnComplexity_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturnComplexity has one variant, _Refresh. ProjectComplexity and its stems above are
        ''' unrelated.
        ''' </summary>
        Private _taxReturnComplexity As Common.DAL.Silos.TaxReturnComplexity.API

        Private _taxReturnComplexity_Refresh_IsInstantiated As Boolean
        Private _taxReturnComplexity_Refresh As Common.DAL.Silos.TaxReturnComplexity_Refresh.API

        Private _taxReturnFile_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturnFile is a stem of its own. FileRef and TemplateFile are separate stems that
        ''' share the word File.
        ''' </summary>
        Private _taxReturnFile As Common.DAL.Silos.TaxReturnFile.API

        Private _taxReturnStatus_IsInstantiated As Boolean
        Private _taxReturnStatus As Common.DAL.Silos.TaxReturnStatus.API

        Private _taxReturnType_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxReturnType begins a family of stems: TaxReturnTypeCaption, TaxReturnTypeCountry,
        ''' TaxReturnTypeIncomeType and TaxReturnTypeTaxPeriod. None is a variant, and only
        ''' TaxReturnTypeCaption has variants, _All and _List.
        ''' </summary>
        Private _taxReturnType As Common.DAL.Silos.TaxReturnType.API

        Private _taxReturnTypeCaption_IsInstantiated As Boolean
        Private _taxReturnTypeCaption As Common.DAL.Silos.TaxReturnTypeCaption.API

        Private _taxReturnTypeCaption_All_IsInstantiated As Boolean
        Private _taxReturnTypeCaption_All As Common.DAL.Silos.TaxReturnTypeCaption_All.API

        Private _taxReturnTypeCaption_List_IsInstantiated As Boolean
        Private _taxReturnTypeCaption_List As Common.DAL.Silos.TaxReturnTypeCaption_List.API

        Private _taxReturnTypeCountry_IsInstantiated As Boolean
        Private _taxReturnTypeCountry As Common.DAL.Silos.TaxReturnTypeCountry.API

        Private _taxReturnTypeIncomeType_IsInstantiated As Boolean
        Private _taxReturnTypeIncomeType As Common.DAL.Silos.TaxReturnTypeIncomeType.API

        Private _taxReturnTypeTaxPeriod_IsInstantiated As Boolean
        Private _taxReturnTypeTaxPeriod As Common.DAL.Silos.TaxReturnTypeTaxPeriod.API

        Private _taxSelfEmployment_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxSelfEmployment has _CodeGen plus NonUS and US forms, each with List and SimpleList,
        ''' which is the same seven-variant layout as TaxDividend.
        ''' </summary>
        Private _taxSelfEmployment As Common.DAL.Silos.TaxSelfEmployment.API

        Private _taxSelfEmployment_CodeGen_IsInstantiated As Boolean
        Private _taxSelfEmployment_CodeGen As Common.DAL.Silos.TaxSelfEmployment_CodeGen.API


        Private _taxSelfEmployment_NonUS_IsInstantiated As Boolean
        Private _taxSelfEmployment_NonUS As Common.DAL.Silos.TaxSelfEmployment_NonUS.API

        Private _taxSelfEmployment_NonUSList_IsInstantiated As Boolean
        Private _taxSelfEmployment_NonUSList As Common.DAL.Silos.TaxSelfEmployment_NonUSList.API

        Private _taxSelfEmployment_NonUSSimpleList_IsInstantiated As Boolean
        Private _taxSelfEmployment_NonUSSimpleList As Common.DAL.Silos.TaxSelfEmployment_NonUSSimpleList.API

        Private _taxSelfEmployment_US_IsInstantiated As Boolean
        Private _taxSelfEmployment_US As Common.DAL.Silos.TaxSelfEmployment_US.API

        Private _taxSelfEmployment_USList_IsInstantiated As Boolean
        Private _taxSelfEmployment_USList As Common.DAL.Silos.TaxSelfEmployment_USList.API

        Private _taxSelfEmployment_USSimpleList_IsInstantiated As Boolean
        Private _taxSelfEmployment_USSimpleList As Common.DAL.Silos.TaxSelfEmployment_USSimpleList.API

        Private _taxSelfEmploymentExpense_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxSelfEmploymentExpense has no plain _CodeGen, only _OtherCodeGen, alongside NonUS and
        ''' US forms with their List and SimpleList pairs.
        ''' </summary>
        Private _taxSelfEmploymentExpense As Common.DAL.Silos.TaxSelfEmploymentExpense.API

        Private _taxSelfEmploymentExpense_NonUS_IsInstantiated As Boolean
        Private _taxSelfEmploymentExpense_NonUS As Common.DAL.Silos.TaxSelfEmploymentExpense_NonUS.API

        Private _taxSelfEmploymentExpense_NonUSList_IsInstantiated As Boolean
        Private _taxSelfEmploymentExpense_NonUSList As Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList.API

        Private _taxSelfEmploymentExpense_NonUSSimpleList_IsInstantiated As Boolean
        Private _taxSelfEmploymentExpense_NonUSSimpleList As Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSSimpleList.API


        Private _taxSelfEmploymentExpense_OtherCodeGen_IsInstantiated As Boolean
        Private _taxSelfEmploymentExpense_OtherCodeGen As Common.DAL.Silos.TaxSelfEmploymentExpense_OtherCodeGen.API

        Private _taxSelfEmploymentExpense_US_IsInstantiated As Boolean
        Private _taxSelfEmploymentExpense_US As Common.DAL.Silos.TaxSelfEmploymentExpense_US.API

        Private _taxSelfEmploymentExpense_USList_IsInstantiated As Boolean
        Private _taxSelfEmploymentExpense_USList As Common.DAL.Silos.TaxSelfEmploymentExpense_USList.API

        Private _taxSelfEmploymentExpense_USSimpleList_IsInstantiated As Boolean
        Private _taxSelfEmploymentExpense_USSimpleList As Common.DAL.Silos.TaxSelfEmploymentExpense_USSimpleList.API


        Private _taxSelfEmploymentVehicle_IsInstantiated As Boolean
        Private _taxSelfEmploymentVehicle As Common.DAL.Silos.TaxSelfEmploymentVehicle.API

        Private _taxSelfEmploymentVehicle_CodeGen_IsInstantiated As Boolean
        Private _taxSelfEmploymentVehicle_CodeGen As Common.DAL.Silos.TaxSelfEmploymentVehicle_CodeGen.API

        Private _taxSelfEmploymentVehicle_NonUSList_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxSelfEmploymentVehicle has List and SimpleList pairs for NonUS and US but no plain
        ''' _NonUS or _US pair, unlike TaxSelfEmploymentExpense above.
        ''' </summary>
        Private _taxSelfEmploymentVehicle_NonUSList As Common.DAL.Silos.TaxSelfEmploymentVehicle_NonUSList.API

        Private _taxSelfEmploymentVehicle_NonUSSimpleList_IsInstantiated As Boolean
        Private _taxSelfEmploymentVehicle_NonUSSimpleList As Common.DAL.Silos.TaxSelfEmploymentVehicle_NonUSSimpleList.API

        Private _taxSelfEmploymentVehicle_USList_IsInstantiated As Boolean
        Private _taxSelfEmploymentVehicle_USList As Common.DAL.Silos.TaxSelfEmploymentVehicle_USList.API

        Private _taxSelfEmploymentVehicle_USSimpleList_IsInstantiated As Boolean
        Private _taxSelfEmploymentVehicle_USSimpleList As Common.DAL.Silos.TaxSelfEmploymentVehicle_USSimpleList.API

        Private _taxStateFiling_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxStateFiling has _List and _SimpleList. It is separate from TaxReturn_StateFiling and
        ''' from the FilingMethod and FilingStatus stems.
        ''' </summary>
        Private _taxStateFiling As Common.DAL.Silos.TaxStateFiling.API

        Private _taxStateFiling_List_IsInstantiated As Boolean
        Private _taxStateFiling_List As Common.DAL.Silos.TaxStateFiling_List.API

        Private _taxStateFiling_SimpleList_IsInstantiated As Boolean
        Private _taxStateFiling_SimpleList As Common.DAL.Silos.TaxStateFiling_SimpleList.API

        Private _taxThreshold_IsInstantiated As Boolean
        Private _taxThreshold As Common.DAL.Silos.TaxThreshold.API


        Private _taxThreshold_CaptionHelper_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxThreshold_CaptionHelper is the only TaxThreshold variant. It has its own flag,
        ''' separate from the base pair.
        ''' </summary>
        Private _taxThreshold_CaptionHelper As Common.DAL.Silos.TaxThreshold_CaptionHelper.API

        Private _taxTrip_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxTrip has _CodeGen and _List but no _SimpleList. TaxReturn_USTravel is unrelated to
        ''' it.
        ''' </summary>
        Private _taxTrip As Common.DAL.Silos.TaxTrip.API


        Private _taxTrip_CodeGen_IsInstantiated As Boolean
        Private _taxTrip_CodeGen As Common.DAL.Silos.TaxTrip_CodeGen.API

        Private _taxTrip_List_IsInstantiated As Boolean
        Private _taxTrip_List As Common.DAL.Silos.TaxTrip_List.API

        Private _taxType_IsInstantiated As Boolean
        Private _taxType As Common.DAL.Silos.TaxType.API


        Private _taxUnemploymentBenefit_IsInstantiated As Boolean
        ''' <summary>
        ''' TaxUnemploymentBenefit has _List and _SimpleList but no _CodeGen. Each is a separate
        ''' pair.
        ''' </summary>
        Private _taxUnemploymentBenefit As Common.DAL.Silos.TaxUnemploymentBenefit.API

        Private _taxUnemploymentBenefit_List_IsInstantiated As Boolean
        Private _taxUnemploymentBenefit_List As Common.DAL.Silos.TaxUnemploymentBenefit_List.API


        Private _taxUnemploymentBenefit_SimpleList_IsInstantiated As Boolean
        Private _taxUnemploymentBenefit_SimpleList As Common.DAL.Silos.TaxUnemploymentBenefit_SimpleList.API

        Private _taxYear_AddTaxReturnList_IsInstantiated As Boolean
        ''' <summary>
        ''' This region declares no _taxYear base pair. AddTaxReturnList and CCHTaxReturnImport are
        ''' the only TaxYear stems, and CalendarYear near the top is unrelated.
        ''' </summary>
        Private _taxYear_AddTaxReturnList As Common.DAL.Silos.TaxYear_AddTaxReturnList.API

        Private _taxYear_CCHTaxReturnImport_IsInstantiated As Boolean
        Private _taxYear_CCHTaxReturnImport As Common.DAL.Silos.TaxYear_CCHTaxReturnImport.API

        Private _teamHoliday_IsInstantiated As Boolean
        ''' <summary>
        ''' TeamHoliday, TeamLeave, TeamLeaveAllowance, TeamLeaveBlackout, TeamLeaveType and
        ''' TeamRole are six separate stems. TeamHoliday, TeamLeave and TeamLeaveAllowance carry
        ''' variants of their own.
        ''' </summary>
        Private _teamHoliday As Common.DAL.Silos.TeamHoliday.API

        Private _teamHoliday_List_IsInstantiated As Boolean
        Private _teamHoliday_List As Common.DAL.Silos.TeamHoliday_List.API

        Private _teamLeave_IsInstantiated As Boolean
        Private _teamLeave As Common.DAL.Silos.TeamLeave.API

        Private _teamLeave_Approve_IsInstantiated As Boolean
        Private _teamLeave_Approve As Common.DAL.Silos.TeamLeave_Approve.API

        Private _teamLeave_List_IsInstantiated As Boolean
        Private _teamLeave_List As Common.DAL.Silos.TeamLeave_List.API

        Private _teamLeaveAllowance_IsInstantiated As Boolean
        Private _teamLeaveAllowance As Common.DAL.Silos.TeamLeaveAllowance.API

        Private _teamLeaveAllowance_Refresh_IsInstantiated As Boolean
        Private _teamLeaveAllowance_Refresh As Common.DAL.Silos.TeamLeaveAllowance_Refresh.API

        Private _teamLeaveBlackout_IsInstantiated As Boolean
        ''' <summary>
        ''' TeamLeaveBlackout writes Blackout with a lowercase o, while DBScheduleJob_IsBlackOutTime
        ''' uses a capital O. A case-sensitive search for one spelling misses the other.
        ''' </summary>
        Private _teamLeaveBlackout As Common.DAL.Silos.TeamLeaveBlackout.API

        Private _teamLeaveType_IsInstantiated As Boolean
        Private _teamLeaveType As Common.DAL.Silos.TeamLeaveType.API

        Private _teamRole_IsInstantiated As Boolean
        Private _teamRole As Common.DAL.Silos.TeamRole.API

        Private _template_IsInstantiated As Boolean
        ''' <summary>
        ''' Template, TemplateFile, TemplateFragment and TemplateSection are four stems with no
        ''' underscore link. Each flag stands alone.
        ''' </summary>
        Private _template As Common.DAL.Silos.Template.API

        Private _templateFile_IsInstantiated As Boolean
        Private _templateFile As Common.DAL.Silos.TemplateFile.API

        Private _templateFragment_IsInstantiated As Boolean
        Private _templateFragment As Common.DAL.Silos.TemplateFragment.API

        Private _templateSection_IsInstantiated As Boolean
        Private _templateSection As Common.DAL.Silos.TemplateSection.API

        Private _timesheet_IsInstantiated As Boolean
        ''' <summary>
        ''' Timesheet has one variant, _List. This region declares no _timesheetKPI base pair, only
        ''' its _List, _Refresh and _SummaryList variants.
        ''' </summary>
        Private _timesheet As Common.DAL.Silos.Timesheet.API

        Private _timesheet_List_IsInstantiated As Boolean
        Private _timesheet_List As Common.DAL.Silos.Timesheet_List.API

        Private _timesheetKPI_List_IsInstantiated As Boolean
        Private _timesheetKPI_List As Common.DAL.Silos.TimesheetKPI_List.API

        Private _timesheetKPI_Refresh_IsInstantiated As Boolean
        Private _timesheetKPI_Refresh As Common.DAL.Silos.TimesheetKPI_Refresh.API

        Private _timesheetKPI_SummaryList_IsInstantiated As Boolean
        Private _timesheetKPI_SummaryList As Common.DAL.Silos.TimesheetKPI_SummaryList.API


        Private _timesheetSubType_IsInstantiated As Boolean
        ''' <summary>
        ''' TimesheetSubType and TimesheetType are two stems. Neither is a Timesheet variant,
        ''' because no underscore follows Timesheet in their names.
        ''' </summary>
        Private _timesheetSubType As Common.DAL.Silos.TimesheetSubType.API

        Private _timesheetType_IsInstantiated As Boolean
        Private _timesheetType As Common.DAL.Silos.TimesheetType.API

        Private _timeZone_IsInstantiated As Boolean
        ''' <summary>
        ''' The type is written with its Common.DAL.Silos path, so TimeZone is resolved inside that
        ''' namespace rather than as a same-named type elsewhere.
        ''' </summary>
        Private _timeZone As Common.DAL.Silos.TimeZone.API

        Private _topData_TaxReturn_IsInstantiated As Boolean
        ''' <summary>
        ''' TopData_TaxReturn lowers only the T of TopData, giving _topData_TaxReturn. The TaxReturn
        ''' part after the underscore keeps its capital, and this region declares no _topData base
        ''' pair.
        ''' </summary>
        Private _topData_TaxReturn As Common.DAL.Silos.TopData_TaxReturn.API

        Private _trafficLight_IsInstantiated As Boolean
        Private _trafficLight As Common.DAL.Silos.TrafficLight.API

        Private _tSJType_IsInstantiated As Boolean
        ''' <summary>
        ''' TSJType lowers to tSJType and has one variant, _Usage. The TSJTypeCodeGen names in the
        ''' TaxDependentProvider and TaxGift groups are separate pairs.
        ''' </summary>
        Private _tSJType As Common.DAL.Silos.TSJType.API

        Private _tSJType_Usage_IsInstantiated As Boolean
        Private _tSJType_Usage As Common.DAL.Silos.TSJType_Usage.API

        Private _twoFactorDevice_IsInstantiated As Boolean
        ''' <summary>
        ''' TwoFactorDevice has one variant, _Overnight. TwoFactorType below is a separate stem, as
        ''' are the DBUser TwoFactor variants.
        ''' </summary>
        Private _twoFactorDevice As Common.DAL.Silos.TwoFactorDevice.API


        Private _twoFactorDevice_Overnight_IsInstantiated As Boolean
        Private _twoFactorDevice_Overnight As Common.DAL.Silos.TwoFactorDevice_Overnight.API

        Private _twoFactorType_IsInstantiated As Boolean
        Private _twoFactorType As Common.DAL.Silos.TwoFactorType.API


        ''' <summary>
        ''' Every pair from here to the end follows the same pattern: both fields start at their
        ''' defaults, so a False flag and a Nothing reference are the normal state for any accessor
        ''' that has not yet been used on this instance.
        ''' </summary>
        Private _userGroup_IsInstantiated As Boolean
        ''' <summary>
        ''' UserGroup is unrelated to ParentUserGroup and DBSecurityGroup. Each of the three has its
        ''' own flag.
        ''' </summary>
        Private _userGroup As Common.DAL.Silos.UserGroup.API

        Private _uSState_IsInstantiated As Boolean
        Private _uSState As Common.DAL.Silos.USState.API

        Private _visaType_IsInstantiated As Boolean
        Private _visaType As Common.DAL.Silos.VisaType.API

        Private _websiteAction_IsInstantiated As Boolean
        ''' <summary>
        ''' WebsiteAction is a standalone stem. Config_IsWebsiteActionNotification is a Config
        ''' variant with a separate flag.
        ''' </summary>
        Private _websiteAction As Common.DAL.Silos.WebsiteAction.API

        Private _winScreen_IsInstantiated As Boolean
        ''' <summary>
        ''' WinScreen has one variant, _SortOrder. TaxReturn_WinScreenList is a TaxReturn variant
        ''' under another base.
        ''' </summary>
        Private _winScreen As Common.DAL.Silos.WinScreen.API

        Private _winScreen_SortOrder_IsInstantiated As Boolean
        Private _winScreen_SortOrder As Common.DAL.Silos.WinScreen_SortOrder.API

        Private _workflowAction_IsInstantiated As Boolean
        ''' <summary>
        ''' WorkflowAction has _Refresh and _SimpleList, and WorkflowStatus has _SimpleList and
        ''' _SortOrder. WorkflowType has no variants here.
        ''' </summary>
        Private _workflowAction As Common.DAL.Silos.WorkflowAction.API

        Private _workflowAction_Refresh_IsInstantiated As Boolean
        Private _workflowAction_Refresh As Common.DAL.Silos.WorkflowAction_Refresh.API

        Private _workflowAction_SimpleList_IsInstantiated As Boolean
        Private _workflowAction_SimpleList As Common.DAL.Silos.WorkflowAction_SimpleList.API


        Private _workflowStatus_IsInstantiated As Boolean
        Private _workflowStatus As Common.DAL.Silos.WorkflowStatus.API

        Private _workflowStatus_SimpleList_IsInstantiated As Boolean
        Private _workflowStatus_SimpleList As Common.DAL.Silos.WorkflowStatus_SimpleList.API

        Private _workflowStatus_SortOrder_IsInstantiated As Boolean
        Private _workflowStatus_SortOrder As Common.DAL.Silos.WorkflowStatus_SortOrder.API

        Private _workflowType_IsInstantiated As Boolean
        Private _workflowType As Common.DAL.Silos.WorkflowType.API

        Private _workPattern_IsInstantiated As Boolean
        Private _workPattern As Common.DAL.Silos.WorkPattern.API

        Private _yNAnswer_IsInstantiated As Boolean
        ''' <summary>
        ''' YNAnswer lowers to yNAnswer. None of the fields in this region has an initializer, so
        ''' the order in which they are declared has no effect at run time, and placement only helps
        ''' a reader find them.
        ''' </summary>
        Private _yNAnswer As Common.DAL.Silos.YNAnswer.API

#End Region

    End Class


End Namespace
