Namespace DAL
Partial Public Class AppDBService

    ''' <summary>
    ''' Each getter in this class follows the same pattern. It creates its API on first read with
    ''' DBConnection.AppDbCredentials and caches it in the backing field. Every later read returns
    ''' that same instance, and the credentials are not passed again. The matching _IsInstantiated
    ''' flag turns True on the first read that gets past construction, and no code in this class
    ''' sets it back to False or clears the field.
    ''' </summary>
    Public ReadOnly Property ClientPrice_List() As Silos.ClientPrice_List.API
        Get
            ' The cached instance is reused only while the field is not Nothing. While it is still
            ' Nothing, each read tries construction again.
            If _clientPrice_List Is Nothing Then
                ' If this constructor throws, the exception leaves the getter before the flag
                ' below is set. The field stays Nothing and the flag stays False, so the next read
                ' retries construction.
                _clientPrice_List = New Silos.ClientPrice_List.API(DBConnection.AppDbCredentials)
            End If
            ' This runs on every read, not just the one that creates the API. Setting True again
            ' is harmless, and the flag still means that the field holds an instance.
            _clientPrice_List_IsInstantiated = True
            ' Every path that reaches this Return holds a non-Nothing field, because the
            ' constructor call above either yields an object or throws. Example: the first read
            ' builds instance A and returns it. The second read finds A, skips the If, writes True
            ' again and returns A, so the results of two reads compare equal with Is.
            Return _clientPrice_List
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag never creates the API. It stays False until ClientPrice_PrevYear has been
    ''' read and its constructor has returned.
    ''' </summary>
    Public ReadOnly Property ClientPrice_PrevYear_IsInstantiated() As Boolean
        Get
            ' The field starts at the Boolean default of False, and the getter below is the only
            ' code here that writes it. Checking this has no effect on _clientPrice_PrevYear or on
            ' the credentials.
            Return _clientPrice_PrevYear_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The returned type, Silos.ClientPrice_PrevYear.API, is distinct from the one ClientPrice_List
    ''' returns, and each keeps its own backing field. Reading one neither builds nor hands back the
    ''' other.
    ''' </summary>
    Public ReadOnly Property ClientPrice_PrevYear() As Silos.ClientPrice_PrevYear.API
        Get
            ' The only test is whether the field is Nothing, and the credentials are not compared.
            ' If DBConnection.AppDbCredentials changes after the first completed read, this getter
            ' still returns the instance built from the earlier value.
            If _clientPrice_PrevYear Is Nothing Then
                ' The credentials object is read here once. Any later reads reuse the instance
                ' built from it.
                _clientPrice_PrevYear = New Silos.ClientPrice_PrevYear.API(DBConnection.AppDbCredentials)
            End If
            ' This is assigned before the Return, so by the time a caller holds the instance,
            ' ClientPrice_PrevYear_IsInstantiated already reads True.
            _clientPrice_PrevYear_IsInstantiated = True
            ' Each read after the first returns the same reference. Reading this property three
            ' times constructs one API, returns it three times and writes the flag True three
            ' times.
            Return _clientPrice_PrevYear
        End Get
    End Property

    ''' <summary>
    ''' This only reports whether ClientStatus has been read. It does not touch the backing field.
    ''' </summary>
    Public ReadOnly Property ClientStatus_IsInstantiated() As Boolean
        Get
            ' Once a read of ClientStatus has completed, this stays True. A False therefore means
            ' either no read has happened or every read so far threw in the constructor.
            Return _clientStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Only the first completed read calls the Silos.ClientStatus.API constructor. Later reads cost
    ''' a Nothing check, one Boolean write and a return.
    ''' </summary>
    Public ReadOnly Property ClientStatus() As Silos.ClientStatus.API
        Get
            If _clientStatus Is Nothing Then
                ' DBConnection.AppDbCredentials is evaluated only on this branch, so reads after
                ' the first never consult it.
                _clientStatus = New Silos.ClientStatus.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is set after construction, so a failed constructor leaves it False.
            _clientStatus_IsInstantiated = True
            Return _clientStatus
        End Get
    End Property

    ''' <summary>
    ''' Callers can check this without creating the CompanyFamilyPercent API.
    ''' </summary>
    Public ReadOnly Property CompanyFamilyPercent_IsInstantiated() As Boolean
        Get
            ' This tracks CompanyFamilyPercent alone. Reading any other getter in this class
            ' leaves it False.
            Return _companyFamilyPercent_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CompanyFamilyPercent() As Silos.CompanyFamilyPercent.API
        Get
            If _companyFamilyPercent Is Nothing Then
                ' The credentials value is passed straight through with no check here. How a
                ' Nothing or unusable value is handled is up to the Silos.CompanyFamilyPercent.API
                ' constructor, and any exception it throws reaches the caller of this property.
                _companyFamilyPercent = New Silos.CompanyFamilyPercent.API(DBConnection.AppDbCredentials)
            End If
            _companyFamilyPercent_IsInstantiated = True
            Return _companyFamilyPercent
        End Get
    End Property

    ''' <summary>
    ''' False until the CompensationType getter has returned an instance at least once.
    ''' </summary>
    Public ReadOnly Property CompensationType_IsInstantiated() As Boolean
        Get
            ' The getter below writes True only after _compensationType holds an instance, so a
            ' True here means that field is not Nothing.
            Return _compensationType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CompensationType() As Silos.CompensationType.API
        Get
            If _compensationType Is Nothing Then
                ' The credentials object is the only constructor argument, and no other state of
                ' this service is handed to the new API.
                _compensationType = New Silos.CompensationType.API(DBConnection.AppDbCredentials)
            End If
            _compensationType_IsInstantiated = True
            Return _compensationType
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not create the Config API, unlike reading Config itself.
    ''' </summary>
    Public ReadOnly Property Config_IsInstantiated() As Boolean
        Get
            ' A caller can learn whether the Config API exists without paying for its construction
            ' or risking a constructor exception.
            Return _config_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config() As Silos.Config.API
        Get
            ' The first read creates the API, and later reads return the cached instance.
            If _config Is Nothing Then
                ' Config is a separate type from every Config_ property below. Each Config_ getter
                ' builds its own API, so reading Config creates none of them, and reading any of
                ' them does not create this one.
                _config = New Silos.Config.API(DBConnection.AppDbCredentials)
            End If
            _config_IsInstantiated = True
            Return _config
        End Get
    End Property

    ''' <summary>
    ''' Reports only whether the matching getter has been read. It never constructs the API.
    ''' </summary>
    Public ReadOnly Property Config_AzureLevelElevatedDateTime_IsInstantiated() As Boolean
        Get
            Return _config_AzureLevelElevatedDateTime_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Like the other getters, this returns an API object of type
    ''' Silos.Config_AzureLevelElevatedDateTime.API. The first completed read fixes which instance
    ''' every later read returns.
    ''' </summary>
    Public ReadOnly Property Config_AzureLevelElevatedDateTime() As Silos.Config_AzureLevelElevatedDateTime.API
        Get
            If _config_AzureLevelElevatedDateTime Is Nothing Then
                _config_AzureLevelElevatedDateTime = New Silos.Config_AzureLevelElevatedDateTime.API(DBConnection.AppDbCredentials)
            End If
            _config_AzureLevelElevatedDateTime_IsInstantiated = True
            Return _config_AzureLevelElevatedDateTime
        End Get
    End Property

    ''' <summary>
    ''' Stays False until Config_CCHLoginFailure has been read without its constructor throwing.
    ''' </summary>
    Public ReadOnly Property Config_CCHLoginFailure_IsInstantiated() As Boolean
        Get
            Return _config_CCHLoginFailure_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' A thrown constructor propagates out of this getter unchanged because there is no Try block.
    ''' The caller must handle it and may read the property again, which retries construction.
    ''' </summary>
    Public ReadOnly Property Config_CCHLoginFailure() As Silos.Config_CCHLoginFailure.API
        Get
            If _config_CCHLoginFailure Is Nothing Then
                _config_CCHLoginFailure = New Silos.Config_CCHLoginFailure.API(DBConnection.AppDbCredentials)
            End If
            _config_CCHLoginFailure_IsInstantiated = True
            Return _config_CCHLoginFailure
        End Get
    End Property

    ''' <summary>
    ''' This reads the stored flag for Config_ClearSecurityRefresh and nothing else. It is False
    ''' until that getter has completed once.
    ''' </summary>
    Public ReadOnly Property Config_ClearSecurityRefresh_IsInstantiated() As Boolean
        Get
            Return _config_ClearSecurityRefresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_ClearSecurityRefresh() As Silos.Config_ClearSecurityRefresh.API
        Get
            If _config_ClearSecurityRefresh Is Nothing Then
                ' The API is built once from the credentials current at first read.
                ' Config_IsSecurityRefresh further down caches a different API in a different
                ' field, so the two never share an instance.
                _config_ClearSecurityRefresh = New Silos.Config_ClearSecurityRefresh.API(DBConnection.AppDbCredentials)
            End If
            _config_ClearSecurityRefresh_IsInstantiated = True
            Return _config_ClearSecurityRefresh
        End Get
    End Property

    ''' <summary>
    ''' Reading this leaves _config_Deployment untouched.
    ''' </summary>
    Public ReadOnly Property Config_Deployment_IsInstantiated() As Boolean
        Get
            Return _config_Deployment_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Reading Config_Deployment does not create Config_SetIsDeploymentInProgress or
    ''' Config_ReSetIsDeploymentInProgress. Each of those has its own field and flag further down.
    ''' </summary>
    Public ReadOnly Property Config_Deployment() As Silos.Config_Deployment.API
        Get
            If _config_Deployment Is Nothing Then
                _config_Deployment = New Silos.Config_Deployment.API(DBConnection.AppDbCredentials)
            End If
            _config_Deployment_IsInstantiated = True
            Return _config_Deployment
        End Get
    End Property

    ''' <summary>
    ''' This is False until Config_EngagementLetter has returned once. Reading
    ''' Config_IsEngagementLetterTermsEmailRequired does not change it.
    ''' </summary>
    Public ReadOnly Property Config_EngagementLetter_IsInstantiated() As Boolean
        Get
            Return _config_EngagementLetter_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_EngagementLetter() As Silos.Config_EngagementLetter.API
        Get
            If _config_EngagementLetter Is Nothing Then
                ' Config_EngagementLetter and Config_IsEngagementLetterTermsEmailRequired
                ' construct different API types, so caching one does not satisfy the other.
                _config_EngagementLetter = New Silos.Config_EngagementLetter.API(DBConnection.AppDbCredentials)
            End If
            _config_EngagementLetter_IsInstantiated = True
            Return _config_EngagementLetter
        End Get
    End Property

    ''' <summary>
    ''' Checking this creates nothing and does not read DBConnection.AppDbCredentials.
    ''' </summary>
    Public ReadOnly Property Config_HelpTextUpdate_IsInstantiated() As Boolean
        Get
            Return _config_HelpTextUpdate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_HelpTextUpdate() As Silos.Config_HelpTextUpdate.API
        Get
            If _config_HelpTextUpdate Is Nothing Then
                ' Replacing the credentials after this line has run has no effect on this cached
                ' API, because later reads skip this branch entirely.
                _config_HelpTextUpdate = New Silos.Config_HelpTextUpdate.API(DBConnection.AppDbCredentials)
            End If
            _config_HelpTextUpdate_IsInstantiated = True
            Return _config_HelpTextUpdate
        End Get
    End Property

    ''' <summary>
    ''' Becomes True only through a read of Config_IsDataSubmissionReportRequired. Nothing else in
    ''' this class sets it.
    ''' </summary>
    Public ReadOnly Property Config_IsDataSubmissionReportRequired_IsInstantiated() As Boolean
        Get
            Return _config_IsDataSubmissionReportRequired_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Every read after the first returns the same Silos.Config_IsDataSubmissionReportRequired.API,
    ''' whichever caller made the first read.
    ''' </summary>
    Public ReadOnly Property Config_IsDataSubmissionReportRequired() As Silos.Config_IsDataSubmissionReportRequired.API
        Get
            If _config_IsDataSubmissionReportRequired Is Nothing Then
                _config_IsDataSubmissionReportRequired = New Silos.Config_IsDataSubmissionReportRequired.API(DBConnection.AppDbCredentials)
            End If
            _config_IsDataSubmissionReportRequired_IsInstantiated = True
            Return _config_IsDataSubmissionReportRequired
        End Get
    End Property

    ''' <summary>
    ''' This starts False, turns True on the first completed read of the getter below, and then
    ''' stays True.
    ''' </summary>
    Public ReadOnly Property Config_IsEngagementLetterTermsEmailRequired_IsInstantiated() As Boolean
        Get
            Return _config_IsEngagementLetterTermsEmailRequired_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_IsEngagementLetterTermsEmailRequired() As Silos.Config_IsEngagementLetterTermsEmailRequired.API
        Get
            If _config_IsEngagementLetterTermsEmailRequired Is Nothing Then
                ' The If guards construction only. If this line throws, the flag assignment below
                ' is skipped, so both the field and the flag keep their earlier values.
                _config_IsEngagementLetterTermsEmailRequired = New Silos.Config_IsEngagementLetterTermsEmailRequired.API(DBConnection.AppDbCredentials)
            End If
            _config_IsEngagementLetterTermsEmailRequired_IsInstantiated = True
            Return _config_IsEngagementLetterTermsEmailRequired
        End Get
    End Property

    ''' <summary>
    ''' A False here means Config_IsSecurityRefresh has not yet produced an instance.
    ''' </summary>
    Public ReadOnly Property Config_IsSecurityRefresh_IsInstantiated() As Boolean
        Get
            Return _config_IsSecurityRefresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_IsSecurityRefresh() As Silos.Config_IsSecurityRefresh.API
        Get
            If _config_IsSecurityRefresh Is Nothing Then
                ' Config_ClearSecurityRefresh and this property build different API types, and
                ' each is cached in its own field.
                _config_IsSecurityRefresh = New Silos.Config_IsSecurityRefresh.API(DBConnection.AppDbCredentials)
            End If
            _config_IsSecurityRefresh_IsInstantiated = True
            Return _config_IsSecurityRefresh
        End Get
    End Property

    ''' <summary>
    ''' This tracks only Config_IsTaxReturnConfirmNotification. Reading
    ''' Config_IsTaxReturnConsentEmailRequired leaves it unchanged.
    ''' </summary>
    Public ReadOnly Property Config_IsTaxReturnConfirmNotification_IsInstantiated() As Boolean
        Get
            Return _config_IsTaxReturnConfirmNotification_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_IsTaxReturnConfirmNotification() As Silos.Config_IsTaxReturnConfirmNotification.API
        Get
            If _config_IsTaxReturnConfirmNotification Is Nothing Then
                ' The credentials are evaluated here on the first read only. A second read finds
                ' the field set and goes straight to the flag and the Return.
                _config_IsTaxReturnConfirmNotification = New Silos.Config_IsTaxReturnConfirmNotification.API(DBConnection.AppDbCredentials)
            End If
            _config_IsTaxReturnConfirmNotification_IsInstantiated = True
            Return _config_IsTaxReturnConfirmNotification
        End Get
    End Property

    ''' <summary>
    ''' Reading this never calls the constructor below, so it cannot throw the way the getter can.
    ''' </summary>
    Public ReadOnly Property Config_IsTaxReturnConsentEmailRequired_IsInstantiated() As Boolean
        Get
            Return _config_IsTaxReturnConsentEmailRequired_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_IsTaxReturnConsentEmailRequired() As Silos.Config_IsTaxReturnConsentEmailRequired.API
        Get
            If _config_IsTaxReturnConsentEmailRequired Is Nothing Then
                ' This is separate from Config_IsTaxReturnConfirmNotification above, and each
                ' getter caches its own API instance.
                _config_IsTaxReturnConsentEmailRequired = New Silos.Config_IsTaxReturnConsentEmailRequired.API(DBConnection.AppDbCredentials)
            End If
            _config_IsTaxReturnConsentEmailRequired_IsInstantiated = True
            Return _config_IsTaxReturnConsentEmailRequired
        End Get
    End Property

    ''' <summary>
    ''' This is False until Config_IsWebsiteActionNotification completes once, and True from then
    ''' on.
    ''' </summary>
    Public ReadOnly Property Config_IsWebsiteActionNotification_IsInstantiated() As Boolean
        Get
            Return _config_IsWebsiteActionNotification_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_IsWebsiteActionNotification() As Silos.Config_IsWebsiteActionNotification.API
        Get
            If _config_IsWebsiteActionNotification Is Nothing Then
                ' The first completed read stores the instance, and every later read returns that
                ' exact object.
                _config_IsWebsiteActionNotification = New Silos.Config_IsWebsiteActionNotification.API(DBConnection.AppDbCredentials)
            End If
            _config_IsWebsiteActionNotification_IsInstantiated = True
            Return _config_IsWebsiteActionNotification
        End Get
    End Property

    ''' <summary>
    ''' Reading this never creates the Config_MainStatus API.
    ''' </summary>
    Public ReadOnly Property Config_MainStatus_IsInstantiated() As Boolean
        Get
            Return _config_MainStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_MainStatus() As Silos.Config_MainStatus.API
        Get
            If _config_MainStatus Is Nothing Then
                ' Config_MainStatus and Config_WebStatus further down construct different API
                ' types and keep separate fields, so reading one does not create the other.
                _config_MainStatus = New Silos.Config_MainStatus.API(DBConnection.AppDbCredentials)
            End If
            _config_MainStatus_IsInstantiated = True
            Return _config_MainStatus
        End Get
    End Property

    ''' <summary>
    ''' The getter below is the only code here that writes this flag, and it only ever writes True.
    ''' </summary>
    Public ReadOnly Property Config_MaskData_IsInstantiated() As Boolean
        Get
            Return _config_MaskData_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_MaskData() As Silos.Config_MaskData.API
        Get
            If _config_MaskData Is Nothing Then
                ' A Nothing field triggers one constructor call with the current credentials, and
                ' a field that is already set is reused.
                _config_MaskData = New Silos.Config_MaskData.API(DBConnection.AppDbCredentials)
            End If
            _config_MaskData_IsInstantiated = True
            Return _config_MaskData
        End Get
    End Property

    ''' <summary>
    ''' Config_ReSetIsDeploymentInProgress and Config_SetIsDeploymentInProgress below each have
    ''' their own field and flag. Reading one does not create the other.
    ''' </summary>
    Public ReadOnly Property Config_ReSetIsDeploymentInProgress_IsInstantiated() As Boolean
        Get
            Return _config_ReSetIsDeploymentInProgress_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_ReSetIsDeploymentInProgress() As Silos.Config_ReSetIsDeploymentInProgress.API
        Get
            ' Separate from _config_SetIsDeploymentInProgress. Each property caches its own
            ' instance.
            If _config_ReSetIsDeploymentInProgress Is Nothing Then
                _config_ReSetIsDeploymentInProgress = New Silos.Config_ReSetIsDeploymentInProgress.API(DBConnection.AppDbCredentials)
            End If
            _config_ReSetIsDeploymentInProgress_IsInstantiated = True
            Return _config_ReSetIsDeploymentInProgress
        End Get
    End Property

    ''' <summary>
    ''' This is independent of Config_ReSetIsDeploymentInProgress_IsInstantiated. Reading one getter
    ''' of the pair sets only its own flag.
    ''' </summary>
    Public ReadOnly Property Config_SetIsDeploymentInProgress_IsInstantiated() As Boolean
        Get
            Return _config_SetIsDeploymentInProgress_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_SetIsDeploymentInProgress() As Silos.Config_SetIsDeploymentInProgress.API
        Get
            If _config_SetIsDeploymentInProgress Is Nothing Then
                ' Construction happens on the first read of this property even if
                ' Config_ReSetIsDeploymentInProgress has already been built, because that instance
                ' is of a different type in a different field.
                _config_SetIsDeploymentInProgress = New Silos.Config_SetIsDeploymentInProgress.API(DBConnection.AppDbCredentials)
            End If
            _config_SetIsDeploymentInProgress_IsInstantiated = True
            Return _config_SetIsDeploymentInProgress
        End Get
    End Property

    ''' <summary>
    ''' Reports only whether Config_SMSAlertRecipientList has been read successfully.
    ''' </summary>
    Public ReadOnly Property Config_SMSAlertRecipientList_IsInstantiated() As Boolean
        Get
            Return _config_SMSAlertRecipientList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_SMSAlertRecipientList() As Silos.Config_SMSAlertRecipientList.API
        Get
            If _config_SMSAlertRecipientList Is Nothing Then
                ' The field test uses Is Nothing, a reference check, so construction is skipped as
                ' soon as any instance has been stored.
                _config_SMSAlertRecipientList = New Silos.Config_SMSAlertRecipientList.API(DBConnection.AppDbCredentials)
            End If
            _config_SMSAlertRecipientList_IsInstantiated = True
            Return _config_SMSAlertRecipientList
        End Get
    End Property

    ''' <summary>
    ''' Checking this has no side effects. It neither constructs the Config_UpdateScript API nor
    ''' reads the credentials.
    ''' </summary>
    Public ReadOnly Property Config_UpdateScript_IsInstantiated() As Boolean
        Get
            Return _config_UpdateScript_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_UpdateScript() As Silos.Config_UpdateScript.API
        Get
            If _config_UpdateScript Is Nothing Then
                ' If the constructor throws, the exception passes to the caller, and the next read
                ' calls it again with whatever credentials are then current.
                _config_UpdateScript = New Silos.Config_UpdateScript.API(DBConnection.AppDbCredentials)
            End If
            _config_UpdateScript_IsInstantiated = True
            Return _config_UpdateScript
        End Get
    End Property

    ''' <summary>
    ''' This tracks Config_WebCaptionUpdate only, and it is False until that getter has completed
    ''' once.
    ''' </summary>
    Public ReadOnly Property Config_WebCaptionUpdate_IsInstantiated() As Boolean
        Get
            Return _config_WebCaptionUpdate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_WebCaptionUpdate() As Silos.Config_WebCaptionUpdate.API
        Get
            If _config_WebCaptionUpdate Is Nothing Then
                ' Each property keeps one instance, so a second read returns the object created
                ' here rather than a fresh one.
                _config_WebCaptionUpdate = New Silos.Config_WebCaptionUpdate.API(DBConnection.AppDbCredentials)
            End If
            _config_WebCaptionUpdate_IsInstantiated = True
            Return _config_WebCaptionUpdate
        End Get
    End Property

    ''' <summary>
    ''' True means Config_WebStatus has returned an instance at least once.
    ''' </summary>
    Public ReadOnly Property Config_WebStatus_IsInstantiated() As Boolean
        Get
            Return _config_WebStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Config_WebStatus() As Silos.Config_WebStatus.API
        Get
            If _config_WebStatus Is Nothing Then
                ' The API is built on first read with the credentials current at that moment.
                _config_WebStatus = New Silos.Config_WebStatus.API(DBConnection.AppDbCredentials)
            End If
            _config_WebStatus_IsInstantiated = True
            Return _config_WebStatus
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not create the CostCentre API.
    ''' </summary>
    Public ReadOnly Property CostCentre_IsInstantiated() As Boolean
        Get
            Return _costCentre_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CostCentre() As Silos.CostCentre.API
        Get
            If _costCentre Is Nothing Then
                ' The CostCentre API is built here on the first read and reused after that.
                _costCentre = New Silos.CostCentre.API(DBConnection.AppDbCredentials)
            End If
            _costCentre_IsInstantiated = True
            Return _costCentre
        End Get
    End Property

    ''' <summary>
    ''' Country and Country_PhoneCode each cache their own instance, and each flag tracks only its
    ''' own getter.
    ''' </summary>
    Public ReadOnly Property Country_IsInstantiated() As Boolean
        Get
            Return _country_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Country() As Silos.Country.API
        Get
            If _country Is Nothing Then
                ' Country_PhoneCode below has a different API type and field, so reading Country
                ' does not make Country_PhoneCode_IsInstantiated True.
                _country = New Silos.Country.API(DBConnection.AppDbCredentials)
            End If
            _country_IsInstantiated = True
            Return _country
        End Get
    End Property

    ''' <summary>
    ''' Only Country_PhoneCode sets this, and it is independent of Country_IsInstantiated.
    ''' </summary>
    Public ReadOnly Property Country_PhoneCode_IsInstantiated() As Boolean
        Get
            Return _country_PhoneCode_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Country_PhoneCode() As Silos.Country_PhoneCode.API
        Get
            If _country_PhoneCode Is Nothing Then
                ' Construction happens once for this property, even when Country already holds its
                ' own API.
                _country_PhoneCode = New Silos.Country_PhoneCode.API(DBConnection.AppDbCredentials)
            End If
            _country_PhoneCode_IsInstantiated = True
            Return _country_PhoneCode
        End Get
    End Property

    ''' <summary>
    ''' Currency and CurrencySeries each keep their own field and flag.
    ''' </summary>
    Public ReadOnly Property Currency_IsInstantiated() As Boolean
        Get
            Return _currency_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Currency() As Silos.Currency.API
        Get
            If _currency Is Nothing Then
                ' Currency and CurrencySeries are each built on their own first reads, and neither
                ' getter builds the other.
                _currency = New Silos.Currency.API(DBConnection.AppDbCredentials)
            End If
            _currency_IsInstantiated = True
            Return _currency
        End Get
    End Property

    ''' <summary>
    ''' This is False until CurrencySeries has returned once, whatever the state of Currency.
    ''' </summary>
    Public ReadOnly Property CurrencySeries_IsInstantiated() As Boolean
        Get
            Return _currencySeries_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CurrencySeries() As Silos.CurrencySeries.API
        Get
            If _currencySeries Is Nothing Then
                ' Once stored, this instance is returned on every later read.
                _currencySeries = New Silos.CurrencySeries.API(DBConnection.AppDbCredentials)
            End If
            _currencySeries_IsInstantiated = True
            Return _currencySeries
        End Get
    End Property

    ''' <summary>
    ''' False until CurrentVersion has returned an instance.
    ''' </summary>
    Public ReadOnly Property CurrentVersion_IsInstantiated() As Boolean
        Get
            Return _currentVersion_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CurrentVersion() As Silos.CurrentVersion.API
        Get
            If _currentVersion Is Nothing Then
                ' Only the first completed read runs this constructor.
                _currentVersion = New Silos.CurrentVersion.API(DBConnection.AppDbCredentials)
            End If
            _currentVersion_IsInstantiated = True
            Return _currentVersion
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag never constructs the DatabaseBackup API.
    ''' </summary>
    Public ReadOnly Property DatabaseBackup_IsInstantiated() As Boolean
        Get
            Return _databaseBackup_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DatabaseBackup() As Silos.DatabaseBackup.API
        Get
            If _databaseBackup Is Nothing Then
                ' The constructor call is the only step in this getter that can throw. The flag
                ' write and the Return after it do not fail.
                _databaseBackup = New Silos.DatabaseBackup.API(DBConnection.AppDbCredentials)
            End If
            _databaseBackup_IsInstantiated = True
            Return _databaseBackup
        End Get
    End Property

    ''' <summary>
    ''' This is False until the DayOfWeek property below has returned. It holds no day value.
    ''' </summary>
    Public ReadOnly Property DayOfWeek_IsInstantiated() As Boolean
        Get
            Return _dayOfWeek_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The return type is Silos.DayOfWeek.API, not the framework DayOfWeek enumeration.
    ''' </summary>
    Public ReadOnly Property DayOfWeek() As Silos.DayOfWeek.API
        Get
            If _dayOfWeek Is Nothing Then
                ' Built from the credentials current at this moment. Later reads return this same
                ' instance.
                _dayOfWeek = New Silos.DayOfWeek.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is written after the constructor returns, so a failed first read leaves
            ' DayOfWeek_IsInstantiated False.
            _dayOfWeek_IsInstantiated = True
            Return _dayOfWeek
        End Get
    End Property

    ''' <summary>
    ''' Reports only whether DBChangeLogKey has been read. It does not touch the backing field.
    ''' </summary>
    Public ReadOnly Property DBChangeLogKey_IsInstantiated() As Boolean
        Get
            Return _dBChangeLogKey_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBChangeLogKey() As Silos.DBChangeLogKey.API
        Get
            If _dBChangeLogKey Is Nothing Then
                ' The DBChangeLogKey API is created once here, and every later read returns it
                ' unchanged.
                _dBChangeLogKey = New Silos.DBChangeLogKey.API(DBConnection.AppDbCredentials)
            End If
            _dBChangeLogKey_IsInstantiated = True
            Return _dBChangeLogKey
        End Get
    End Property

    ''' <summary>
    ''' This tracks DBFragmentField only and is set True on its first completed read.
    ''' </summary>
    Public ReadOnly Property DBFragmentField_IsInstantiated() As Boolean
        Get
            Return _dBFragmentField_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBFragmentField() As Silos.DBFragmentField.API
        Get
            If _dBFragmentField Is Nothing Then
                ' This uses the same credentials source as every other getter in this class, read
                ' at the moment of first construction.
                _dBFragmentField = New Silos.DBFragmentField.API(DBConnection.AppDbCredentials)
            End If
            _dBFragmentField_IsInstantiated = True
            Return _dBFragmentField
        End Get
    End Property

    ''' <summary>
    ''' This is False while no read of DBMenuSection has completed.
    ''' </summary>
    Public ReadOnly Property DBMenuSection_IsInstantiated() As Boolean
        Get
            Return _dBMenuSection_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBMenuSection() As Silos.DBMenuSection.API
        Get
            If _dBMenuSection Is Nothing Then
                ' Later reads skip this line, so they do not depend on the credentials still being
                ' available.
                _dBMenuSection = New Silos.DBMenuSection.API(DBConnection.AppDbCredentials)
            End If
            _dBMenuSection_IsInstantiated = True
            Return _dBMenuSection
        End Get
    End Property

    ''' <summary>
    ''' Reading this has no side effects on _dBProcData.
    ''' </summary>
    Public ReadOnly Property DBProcData_IsInstantiated() As Boolean
        Get
            Return _dBProcData_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBProcData() As Silos.DBProcData.API
        Get
            If _dBProcData Is Nothing Then
                ' There is one constructor call on the first completed read. A failed call leaves
                ' _dBProcData Nothing for the next attempt.
                _dBProcData = New Silos.DBProcData.API(DBConnection.AppDbCredentials)
            End If
            _dBProcData_IsInstantiated = True
            Return _dBProcData
        End Get
    End Property

    ''' <summary>
    ''' Each DBSchedule property below has its own cached instance. Reading one never creates
    ''' another.
    ''' </summary>
    Public ReadOnly Property DBSchedule_IsInstantiated() As Boolean
        Get
            Return _dBSchedule_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBSchedule() As Silos.DBSchedule.API
        Get
            If _dBSchedule Is Nothing Then
                ' DBSchedule_Cancel and DBSchedule_Immediate below are separate types in separate
                ' fields, so neither of them ever returns this instance.
                _dBSchedule = New Silos.DBSchedule.API(DBConnection.AppDbCredentials)
            End If
            _dBSchedule_IsInstantiated = True
            Return _dBSchedule
        End Get
    End Property

    ''' <summary>
    ''' Stays False until DBSchedule_Cancel itself has been read, whatever the state of DBSchedule.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Cancel_IsInstantiated() As Boolean
        Get
            Return _dBSchedule_Cancel_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBSchedule_Cancel() As Silos.DBSchedule_Cancel.API
        Get
            If _dBSchedule_Cancel Is Nothing Then
                ' This is constructed the first time DBSchedule_Cancel is read, even when
                ' DBSchedule already holds an instance.
                _dBSchedule_Cancel = New Silos.DBSchedule_Cancel.API(DBConnection.AppDbCredentials)
            End If
            _dBSchedule_Cancel_IsInstantiated = True
            Return _dBSchedule_Cancel
        End Get
    End Property

    ''' <summary>
    ''' Tracks DBSchedule_Immediate only. It is independent of the DBSchedule flag.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Immediate_IsInstantiated() As Boolean
        Get
            Return _dBSchedule_Immediate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBSchedule_Immediate() As Silos.DBSchedule_Immediate.API
        Get
            If _dBSchedule_Immediate Is Nothing Then
                ' The DBSchedule_Immediate instance stored here is returned on every later read.
                _dBSchedule_Immediate = New Silos.DBSchedule_Immediate.API(DBConnection.AppDbCredentials)
            End If
            _dBSchedule_Immediate_IsInstantiated = True
            Return _dBSchedule_Immediate
        End Get
    End Property

    ''' <summary>
    ''' DBScheduleJob and its related properties each cache a separate instance with a separate
    ''' flag.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_IsInstantiated() As Boolean
        Get
            Return _dBScheduleJob_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBScheduleJob() As Silos.DBScheduleJob.API
        Get
            If _dBScheduleJob Is Nothing Then
                ' The DBScheduleJob_ properties that follow each build their own API, so this
                ' instance does not stand in for any of them.
                _dBScheduleJob = New Silos.DBScheduleJob.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_IsInstantiated = True
            Return _dBScheduleJob
        End Get
    End Property

    ''' <summary>
    ''' This is False until DBScheduleJob_ClearBlockedUntilDateTime returns once. Reading
    ''' DBScheduleJob does not affect it.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated() As Boolean
        Get
            Return _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBScheduleJob_ClearBlockedUntilDateTime() As Silos.DBScheduleJob_ClearBlockedUntilDateTime.API
        Get
            ' If construction fails here, the field remains Nothing and the next read tries again.
            If _dBScheduleJob_ClearBlockedUntilDateTime Is Nothing Then
                _dBScheduleJob_ClearBlockedUntilDateTime = New Silos.DBScheduleJob_ClearBlockedUntilDateTime.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated = True
            ' This returns the stored instance, and the flag above already reads True at this
            ' point.
            Return _dBScheduleJob_ClearBlockedUntilDateTime
        End Get
    End Property

    ''' <summary>
    ''' This tracks only DBScheduleJob_IsBlackOutTime and is unaffected by the other DBScheduleJob
    ''' getters.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_IsBlackOutTime_IsInstantiated() As Boolean
        Get
            Return _dBScheduleJob_IsBlackOutTime_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBScheduleJob_IsBlackOutTime() As Silos.DBScheduleJob_IsBlackOutTime.API
        Get
            If _dBScheduleJob_IsBlackOutTime Is Nothing Then
                ' The API is built on the first completed read. Later reads reuse it without
                ' reading the credentials.
                _dBScheduleJob_IsBlackOutTime = New Silos.DBScheduleJob_IsBlackOutTime.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_IsBlackOutTime_IsInstantiated = True
            Return _dBScheduleJob_IsBlackOutTime
        End Get
    End Property

    ''' <summary>
    ''' This is False until DBScheduleJob_Reset has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_Reset_IsInstantiated() As Boolean
        Get
            Return _dBScheduleJob_Reset_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBScheduleJob_Reset() As Silos.DBScheduleJob_Reset.API
        Get
            If _dBScheduleJob_Reset Is Nothing Then
                ' A thrown constructor here leaves _dBScheduleJob_Reset Nothing and its flag
                ' False.
                _dBScheduleJob_Reset = New Silos.DBScheduleJob_Reset.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_Reset_IsInstantiated = True
            Return _dBScheduleJob_Reset
        End Get
    End Property

    ''' <summary>
    ''' Only the DBScheduleJob_TaskList getter below sets this.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_TaskList_IsInstantiated() As Boolean
        Get
            Return _dBScheduleJob_TaskList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBScheduleJob_TaskList() As Silos.DBScheduleJob_TaskList.API
        Get
            If _dBScheduleJob_TaskList Is Nothing Then
                ' Each read after the first returns this same object.
                _dBScheduleJob_TaskList = New Silos.DBScheduleJob_TaskList.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_TaskList_IsInstantiated = True
            Return _dBScheduleJob_TaskList
        End Get
    End Property

    ''' <summary>
    ''' This tracks DBScheduleJobTable alone, not DBScheduleJob or the DBScheduleJob_ properties
    ''' above.
    ''' </summary>
    Public ReadOnly Property DBScheduleJobTable_IsInstantiated() As Boolean
        Get
            Return _dBScheduleJobTable_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBScheduleJobTable() As Silos.DBScheduleJobTable.API
        Get
            If _dBScheduleJobTable Is Nothing Then
                ' The API is constructed on the first read and then cached.
                _dBScheduleJobTable = New Silos.DBScheduleJobTable.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJobTable_IsInstantiated = True
            Return _dBScheduleJobTable
        End Get
    End Property

    ''' <summary>
    ''' DBScheduler and DBScheduler_List are cached separately.
    ''' </summary>
    Public ReadOnly Property DBScheduler_IsInstantiated() As Boolean
        Get
            Return _dBScheduler_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBScheduler() As Silos.DBScheduler.API
        Get
            If _dBScheduler Is Nothing Then
                ' DBScheduler_List below caches a different API type, so reading DBScheduler
                ' leaves DBScheduler_List_IsInstantiated False.
                _dBScheduler = New Silos.DBScheduler.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduler_IsInstantiated = True
            Return _dBScheduler
        End Get
    End Property

    ''' <summary>
    ''' This is True only after DBScheduler_List has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBScheduler_List_IsInstantiated() As Boolean
        Get
            Return _dBScheduler_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBScheduler_List() As Silos.DBScheduler_List.API
        Get
            If _dBScheduler_List Is Nothing Then
                ' The instance built here is the one that every later read of DBScheduler_List
                ' returns.
                _dBScheduler_List = New Silos.DBScheduler_List.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduler_List_IsInstantiated = True
            Return _dBScheduler_List
        End Get
    End Property

    ''' <summary>
    ''' DBScreen and DBScreenControl each have their own field and flag.
    ''' </summary>
    Public ReadOnly Property DBScreen_IsInstantiated() As Boolean
        Get
            Return _dBScreen_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBScreen() As Silos.DBScreen.API
        Get
            If _dBScreen Is Nothing Then
                ' DBScreenControl below has its own field, so this instance is not shared with it.
                _dBScreen = New Silos.DBScreen.API(DBConnection.AppDbCredentials)
            End If
            _dBScreen_IsInstantiated = True
            Return _dBScreen
        End Get
    End Property

    ''' <summary>
    ''' Only DBScreenControl sets this, and reads of DBScreen do not affect it.
    ''' </summary>
    Public ReadOnly Property DBScreenControl_IsInstantiated() As Boolean
        Get
            Return _dBScreenControl_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBScreenControl() As Silos.DBScreenControl.API
        Get
            If _dBScreenControl Is Nothing Then
                ' The API is constructed once, on the first completed read.
                _dBScreenControl = New Silos.DBScreenControl.API(DBConnection.AppDbCredentials)
            End If
            _dBScreenControl_IsInstantiated = True
            Return _dBScreenControl
        End Get
    End Property

    ''' <summary>
    ''' Reading this never creates the DBSecurityGroup API.
    ''' </summary>
    Public ReadOnly Property DBSecurityGroup_IsInstantiated() As Boolean
        Get
            Return _dBSecurityGroup_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBSecurityGroup() As Silos.DBSecurityGroup.API
        Get
            If _dBSecurityGroup Is Nothing Then
                ' If the first read fails in the constructor, the next read tries again. Nothing
                ' records the failure.
                _dBSecurityGroup = New Silos.DBSecurityGroup.API(DBConnection.AppDbCredentials)
            End If
            _dBSecurityGroup_IsInstantiated = True
            Return _dBSecurityGroup
        End Get
    End Property

    ''' <summary>
    ''' Each DBUser property below caches its own instance. Reading DBUser does not set any of their
    ''' flags.
    ''' </summary>
    Public ReadOnly Property DBUser_IsInstantiated() As Boolean
        Get
            Return _dBUser_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUser() As Silos.DBUser.API
        Get
            If _dBUser Is Nothing Then
                ' The DBUser_ properties that follow construct their own APIs, so none of them
                ' returns this instance.
                _dBUser = New Silos.DBUser.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_IsInstantiated = True
            Return _dBUser
        End Get
    End Property

    ''' <summary>
    ''' Becomes True only through a read of DBUser_AdminPasswordResetRequest.
    ''' </summary>
    Public ReadOnly Property DBUser_AdminPasswordResetRequest_IsInstantiated() As Boolean
        Get
            Return _dBUser_AdminPasswordResetRequest_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUser_AdminPasswordResetRequest() As Silos.DBUser_AdminPasswordResetRequest.API
        Get
            If _dBUser_AdminPasswordResetRequest Is Nothing Then
                ' The API is built once from the current credentials and reused by every later
                ' read.
                _dBUser_AdminPasswordResetRequest = New Silos.DBUser_AdminPasswordResetRequest.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_AdminPasswordResetRequest_IsInstantiated = True
            Return _dBUser_AdminPasswordResetRequest
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not construct the DBUser_BlockSQLAccess API.
    ''' </summary>
    Public ReadOnly Property DBUser_BlockSQLAccess_IsInstantiated() As Boolean
        Get
            Return _dBUser_BlockSQLAccess_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUser_BlockSQLAccess() As Silos.DBUser_BlockSQLAccess.API
        Get
            If _dBUser_BlockSQLAccess Is Nothing Then
                ' A constructor exception leaves _dBUser_BlockSQLAccess Nothing, so
                ' DBUser_BlockSQLAccess_IsInstantiated stays False.
                _dBUser_BlockSQLAccess = New Silos.DBUser_BlockSQLAccess.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_BlockSQLAccess_IsInstantiated = True
            Return _dBUser_BlockSQLAccess
        End Get
    End Property

    ''' <summary>
    ''' False until DBUser_ByUserName has returned an instance at least once.
    ''' </summary>
    Public ReadOnly Property DBUser_ByUserName_IsInstantiated() As Boolean
        Get
            Return _dBUser_ByUserName_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUser_ByUserName() As Silos.DBUser_ByUserName.API
        Get
            If _dBUser_ByUserName Is Nothing Then
                ' After the first completed read, this line is never reached again for this
                ' property, because the field is no longer Nothing.
                _dBUser_ByUserName = New Silos.DBUser_ByUserName.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_ByUserName_IsInstantiated = True
            Return _dBUser_ByUserName
        End Get
    End Property

    ''' <summary>
    ''' Reports only whether DBUser_CheckPassword has been read. Checking it creates nothing.
    ''' </summary>
    Public ReadOnly Property DBUser_CheckPassword_IsInstantiated() As Boolean
        Get
            Return _dBUser_CheckPassword_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DBUser_CheckPassword() As Silos.DBUser_CheckPassword.API
        Get
            If _dBUser_CheckPassword Is Nothing Then
                ' The API is created on the first read only, and DBUser_CheckPassword returns this
                ' same object afterwards.
                _dBUser_CheckPassword = New Silos.DBUser_CheckPassword.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_CheckPassword_IsInstantiated = True
            Return _dBUser_CheckPassword
        End Get
    End Property

    ''' <summary>
    ''' Reads only the stored flag and never constructs an API.
    ''' </summary>
    Public ReadOnly Property DBUser_ClearPasswordReset_IsInstantiated() As Boolean
        Get
            ' This returns the stored Boolean, which holds False until something assigns it.
            ' Reading it has no other effect.
            Return _dBUser_ClearPasswordReset_IsInstantiated
        End Get
    End Property

End Class
End Namespace
