' Serves database API objects from the Silos namespace as lazily created, cached read-only
' properties of the partial AppDBService class. Each object getter checks its backing field,
' builds the API from DBConnection.AppDbCredentials only while that field is Nothing, sets a
' matching Boolean flag to True, and returns the cached object, so every later read on the same
' AppDBService gives back the same instance. Most APIs also get a companion Boolean property,
' named with an _IsInstantiated suffix, that reads the flag without building anything, so other
' code can learn which APIs have been touched. The fields and flags are per-instance state, and
' nothing in these members resets them.
Namespace DAL
Partial Public Class AppDBService

    ''' <summary>
    ''' Credentials are read from DBConnection.AppDbCredentials only when the instance is first
    ''' built, because later reads return the cached object without passing credentials again.
    ''' </summary>
    Public ReadOnly Property SQLAccess As Silos.SQLAccess.API
        Get
            ' This Nothing test is the only guard, so the API constructor runs at most once per
            ' AppDBService instance and only once the field has been filled.
            If _sQLAccess Is Nothing Then
                ' If this constructor throws, the assignment never happens, so the field stays
                ' Nothing and the flag line below is skipped. The next read of the property then
                ' tries construction again.
                _sQLAccess = New Silos.SQLAccess.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is assigned after the If block on every read, not just the creating one. It
            ' is therefore True whether the object was built now or reused, and it never goes back
            ' to False here.
            _sQLAccess_IsInstantiated = True
            Return _sQLAccess
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored flag without touching the SQLRoleMember_AddAll getter, so checking it
    ''' never creates that API. It reads False until the getter below has completed at least once.
    ''' </summary>
    Public ReadOnly Property SQLRoleMember_AddAll_IsInstantiated As Boolean
        Get
            Return _sQLRoleMember_AddAll_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property SQLRoleMember_AddAll As Silos.SQLRoleMember_AddAll.API
        Get
            ' Trace of two reads: on the first, the field is Nothing, so the API is built, stored,
            ' flagged and returned. On the second, the check fails, the flag is set True again,
            ' and the same stored object is returned.
            If _sQLRoleMember_AddAll Is Nothing Then
                _sQLRoleMember_AddAll = New Silos.SQLRoleMember_AddAll.API(DBConnection.AppDbCredentials)
            End If
            ' Runs only after a successful construction or when an instance already exists, so a
            ' True flag means the field holds a non-Nothing API.
            _sQLRoleMember_AddAll_IsInstantiated = True
            Return _sQLRoleMember_AddAll
        End Get
    End Property

    ''' <summary>
    ''' Reports whether SQLRoleMember_DropAll has been read successfully. Its value can change from
    ''' False to True only through the getter that follows, never the other way.
    ''' </summary>
    Public ReadOnly Property SQLRoleMember_DropAll_IsInstantiated As Boolean
        Get
            Return _sQLRoleMember_DropAll_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property SQLRoleMember_DropAll As Silos.SQLRoleMember_DropAll.API
        Get
            If _sQLRoleMember_DropAll Is Nothing Then
                ' The constructor gets the credentials value current at this moment. If
                ' DBConnection.AppDbCredentials changes afterwards, the cached API is not rebuilt
                ' by this property.
                _sQLRoleMember_DropAll = New Silos.SQLRoleMember_DropAll.API(DBConnection.AppDbCredentials)
            End If
            _sQLRoleMember_DropAll_IsInstantiated = True
            Return _sQLRoleMember_DropAll
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag is free of side effects, unlike SQLUser_Invalid itself, which creates its
    ''' API on first access.
    ''' </summary>
    Public ReadOnly Property SQLUser_Invalid_IsInstantiated As Boolean
        Get
            Return _sQLUser_Invalid_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property SQLUser_Invalid As Silos.SQLUser_Invalid.API
        Get
            ' Lazy creation means an AppDBService that never reads SQLUser_Invalid never builds
            ' this API at all.
            If _sQLUser_Invalid Is Nothing Then
                _sQLUser_Invalid = New Silos.SQLUser_Invalid.API(DBConnection.AppDbCredentials)
            End If
            _sQLUser_Invalid_IsInstantiated = True
            Return _sQLUser_Invalid
        End Get
    End Property

    ''' <summary>
    ''' False means the SQLUser_Missing getter has not yet returned on this instance. True means it
    ''' has returned an object at least once.
    ''' </summary>
    Public ReadOnly Property SQLUser_Missing_IsInstantiated As Boolean
        Get
            Return _sQLUser_Missing_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property SQLUser_Missing As Silos.SQLUser_Missing.API
        Get
            If _sQLUser_Missing Is Nothing Then
                ' Same build-once pattern as the other accessors: the API type is named after the
                ' property and gets the shared application credentials.
                _sQLUser_Missing = New Silos.SQLUser_Missing.API(DBConnection.AppDbCredentials)
            End If
            _sQLUser_Missing_IsInstantiated = True
            Return _sQLUser_Missing
        End Get
    End Property

    ''' <summary>
    ''' Companion flag for SysDate. It is independent of the SysDateTime flag below, because each
    ''' API keeps its own field and flag.
    ''' </summary>
    Public ReadOnly Property SysDate_IsInstantiated As Boolean
        Get
            Return _sysDate_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property SysDate As Silos.SysDate.API
        Get
            ' Separate from the SysDateTime check, so reading SysDate never creates the
            ' SysDateTime API, and the reverse also holds.
            If _sysDate Is Nothing Then
                _sysDate = New Silos.SysDate.API(DBConnection.AppDbCredentials)
            End If
            ' Setting the flag here, after construction succeeds, means an exception in the
            ' constructor leaves SysDate_IsInstantiated False.
            _sysDate_IsInstantiated = True
            Return _sysDate
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag set by SysDateTime below and does not construct anything.
    ''' </summary>
    Public ReadOnly Property SysDateTime_IsInstantiated As Boolean
        Get
            Return _sysDateTime_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property SysDateTime As Silos.SysDateTime.API
        Get
            If _sysDateTime Is Nothing Then
                ' Built only on first demand, with the same credential source as every other API
                ' in this class.
                _sysDateTime = New Silos.SysDateTime.API(DBConnection.AppDbCredentials)
            End If
            _sysDateTime_IsInstantiated = True
            Return _sysDateTime
        End Get
    End Property

    ''' <summary>
    ''' The flag for TaxAdvanceChildTaxCredit only. Reading the _List or _SimpleList properties does
    ''' not change it.
    ''' </summary>
    Public ReadOnly Property TaxAdvanceChildTaxCredit_IsInstantiated As Boolean
        Get
            Return _taxAdvanceChildTaxCredit_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxAdvanceChildTaxCredit As Silos.TaxAdvanceChildTaxCredit.API
        Get
            ' The check covers only this one field. The related _List and _SimpleList APIs are
            ' built lazily in their own getters.
            If _taxAdvanceChildTaxCredit Is Nothing Then
                _taxAdvanceChildTaxCredit = New Silos.TaxAdvanceChildTaxCredit.API(DBConnection.AppDbCredentials)
            End If
            _taxAdvanceChildTaxCredit_IsInstantiated = True
            Return _taxAdvanceChildTaxCredit
        End Get
    End Property

    ''' <summary>
    ''' Tracks the _List API separately, so the base TaxAdvanceChildTaxCredit object and this one
    ''' can be in different states.
    ''' </summary>
    Public ReadOnly Property TaxAdvanceChildTaxCredit_List_IsInstantiated As Boolean
        Get
            Return _taxAdvanceChildTaxCredit_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxAdvanceChildTaxCredit_List As Silos.TaxAdvanceChildTaxCredit_List.API
        Get
            If _taxAdvanceChildTaxCredit_List Is Nothing Then
                ' Built with the same credentials as the base API but stored in its own field, so
                ' the two objects are distinct.
                _taxAdvanceChildTaxCredit_List = New Silos.TaxAdvanceChildTaxCredit_List.API(DBConnection.AppDbCredentials)
            End If
            _taxAdvanceChildTaxCredit_List_IsInstantiated = True
            Return _taxAdvanceChildTaxCredit_List
        End Get
    End Property

    ''' <summary>
    ''' Becomes True only after TaxAdvanceChildTaxCredit_SimpleList has been read and its
    ''' construction has succeeded.
    ''' </summary>
    Public ReadOnly Property TaxAdvanceChildTaxCredit_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxAdvanceChildTaxCredit_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxAdvanceChildTaxCredit_SimpleList As Silos.TaxAdvanceChildTaxCredit_SimpleList.API
        Get
            If _taxAdvanceChildTaxCredit_SimpleList Is Nothing Then
                ' Lazy construction: the first read pays the cost of creating the object, and
                ' later reads only pay for the Nothing test.
                _taxAdvanceChildTaxCredit_SimpleList = New Silos.TaxAdvanceChildTaxCredit_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxAdvanceChildTaxCredit_SimpleList_IsInstantiated = True
            Return _taxAdvanceChildTaxCredit_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' The five TaxAlimony flags that follow are independent. Reading one alimony API does not mark
    ''' any of the others.
    ''' </summary>
    Public ReadOnly Property TaxAlimony_IsInstantiated As Boolean
        Get
            Return _taxAlimony_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxAlimony As Silos.TaxAlimony.API
        Get
            ' Worked case: a fresh AppDBService has _taxAlimony as Nothing and the flag False. One
            ' read of TaxAlimony makes both non-default, and they stay that way.
            If _taxAlimony Is Nothing Then
                _taxAlimony = New Silos.TaxAlimony.API(DBConnection.AppDbCredentials)
            End If
            _taxAlimony_IsInstantiated = True
            Return _taxAlimony
        End Get
    End Property

    ''' <summary>
    ''' Reads the flag for TaxAlimony_CodeGen and never builds that API.
    ''' </summary>
    Public ReadOnly Property TaxAlimony_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxAlimony_CodeGen_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxAlimony_CodeGen As Silos.TaxAlimony_CodeGen.API
        Get
            If _taxAlimony_CodeGen Is Nothing Then
                ' Same credential argument as the base TaxAlimony API, but a separate type and a
                ' separate cached instance.
                _taxAlimony_CodeGen = New Silos.TaxAlimony_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxAlimony_CodeGen_IsInstantiated = True
            Return _taxAlimony_CodeGen
        End Get
    End Property

    Public ReadOnly Property TaxAlimony_Paid_IsInstantiated As Boolean
        Get
            Return _taxAlimony_Paid_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxAlimony_Paid As Silos.TaxAlimony_Paid.API
        Get
            ' A Nothing field is the only trigger for creation. Once the first read has succeeded,
            ' this branch is skipped on every later read.
            If _taxAlimony_Paid Is Nothing Then
                _taxAlimony_Paid = New Silos.TaxAlimony_Paid.API(DBConnection.AppDbCredentials)
            End If
            _taxAlimony_Paid_IsInstantiated = True
            Return _taxAlimony_Paid
        End Get
    End Property

    ''' <summary>
    ''' The companion flag for TaxAlimony_PaidList, kept separate from the flag for TaxAlimony_Paid.
    ''' </summary>
    Public ReadOnly Property TaxAlimony_PaidList_IsInstantiated As Boolean
        Get
            Return _taxAlimony_PaidList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxAlimony_PaidList As Silos.TaxAlimony_PaidList.API
        Get
            If _taxAlimony_PaidList Is Nothing Then
                _taxAlimony_PaidList = New Silos.TaxAlimony_PaidList.API(DBConnection.AppDbCredentials)
            End If
            ' Re-assigning True on every read costs nothing extra and keeps the flag in step with
            ' the field after any successful getter call.
            _taxAlimony_PaidList_IsInstantiated = True
            Return _taxAlimony_PaidList
        End Get
    End Property

    ''' <summary>
    ''' Read-only view of the flag. Only the TaxAlimony_PaidSimpleList getter below ever sets it.
    ''' </summary>
    Public ReadOnly Property TaxAlimony_PaidSimpleList_IsInstantiated As Boolean
        Get
            Return _taxAlimony_PaidSimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxAlimony_PaidSimpleList As Silos.TaxAlimony_PaidSimpleList.API
        Get
            If _taxAlimony_PaidSimpleList Is Nothing Then
                _taxAlimony_PaidSimpleList = New Silos.TaxAlimony_PaidSimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxAlimony_PaidSimpleList_IsInstantiated = True
            Return _taxAlimony_PaidSimpleList
        End Get
    End Property

    ''' <summary>
    ''' Reports whether TaxAlimony_Received has been read. The Paid and Received families keep fully
    ''' separate state.
    ''' </summary>
    Public ReadOnly Property TaxAlimony_Received_IsInstantiated As Boolean
        Get
            Return _taxAlimony_Received_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxAlimony_Received As Silos.TaxAlimony_Received.API
        Get
            If _taxAlimony_Received Is Nothing Then
                ' Constructed on first access only, and stored so that later reads share this one
                ' instance.
                _taxAlimony_Received = New Silos.TaxAlimony_Received.API(DBConnection.AppDbCredentials)
            End If
            _taxAlimony_Received_IsInstantiated = True
            Return _taxAlimony_Received
        End Get
    End Property

    ''' <summary>
    ''' Returns False on a new AppDBService until the TaxAlimony_ReceivedList getter has run.
    ''' </summary>
    Public ReadOnly Property TaxAlimony_ReceivedList_IsInstantiated As Boolean
        Get
            Return _taxAlimony_ReceivedList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxAlimony_ReceivedList As Silos.TaxAlimony_ReceivedList.API
        Get
            If _taxAlimony_ReceivedList Is Nothing Then
                _taxAlimony_ReceivedList = New Silos.TaxAlimony_ReceivedList.API(DBConnection.AppDbCredentials)
            End If
            _taxAlimony_ReceivedList_IsInstantiated = True
            Return _taxAlimony_ReceivedList
        End Get
    End Property

    ''' <summary>
    ''' Flag companion for TaxAlimony_ReceivedSimpleList. Checking it does not create the API.
    ''' </summary>
    Public ReadOnly Property TaxAlimony_ReceivedSimpleList_IsInstantiated As Boolean
        Get
            Return _taxAlimony_ReceivedSimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxAlimony_ReceivedSimpleList As Silos.TaxAlimony_ReceivedSimpleList.API
        Get
            If _taxAlimony_ReceivedSimpleList Is Nothing Then
                _taxAlimony_ReceivedSimpleList = New Silos.TaxAlimony_ReceivedSimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxAlimony_ReceivedSimpleList_IsInstantiated = True
            Return _taxAlimony_ReceivedSimpleList
        End Get
    End Property

    ''' <summary>
    ''' Checking this flag instead of reading TaxAuthority avoids constructing that API as a side
    ''' effect.
    ''' </summary>
    Public ReadOnly Property TaxAuthority_IsInstantiated As Boolean
        Get
            Return _taxAuthority_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxAuthority As Silos.TaxAuthority.API
        Get
            If _taxAuthority Is Nothing Then
                ' Creates the TaxAuthority API with the shared credentials the first time the
                ' property is read.
                _taxAuthority = New Silos.TaxAuthority.API(DBConnection.AppDbCredentials)
            End If
            _taxAuthority_IsInstantiated = True
            Return _taxAuthority
        End Get
    End Property

    ''' <summary>
    ''' The TaxCapitalGain family has four members: base, _CodeGen, _List and _SimpleList. Each has
    ''' its own field and flag.
    ''' </summary>
    Public ReadOnly Property TaxCapitalGain_IsInstantiated As Boolean
        Get
            Return _taxCapitalGain_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGain As Silos.TaxCapitalGain.API
        Get
            If _taxCapitalGain Is Nothing Then
                ' Exceptions from this constructor reach the caller, and the field stays Nothing,
                ' so the next read tries construction again.
                _taxCapitalGain = New Silos.TaxCapitalGain.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGain_IsInstantiated = True
            Return _taxCapitalGain
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGain_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxCapitalGain_CodeGen_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGain_CodeGen As Silos.TaxCapitalGain_CodeGen.API
        Get
            If _taxCapitalGain_CodeGen Is Nothing Then
                _taxCapitalGain_CodeGen = New Silos.TaxCapitalGain_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGain_CodeGen_IsInstantiated = True
            Return _taxCapitalGain_CodeGen
        End Get
    End Property

    ''' <summary>
    ''' True after the first successful read of TaxCapitalGain_List, and it does not depend on
    ''' whether the base TaxCapitalGain has been read.
    ''' </summary>
    Public ReadOnly Property TaxCapitalGain_List_IsInstantiated As Boolean
        Get
            Return _taxCapitalGain_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGain_List As Silos.TaxCapitalGain_List.API
        Get
            If _taxCapitalGain_List Is Nothing Then
                _taxCapitalGain_List = New Silos.TaxCapitalGain_List.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGain_List_IsInstantiated = True
            Return _taxCapitalGain_List
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGain_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxCapitalGain_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGain_SimpleList As Silos.TaxCapitalGain_SimpleList.API
        Get
            ' Built lazily and then cached. Callers holding a reference from an earlier read get
            ' the same object that later reads return.
            If _taxCapitalGain_SimpleList Is Nothing Then
                _taxCapitalGain_SimpleList = New Silos.TaxCapitalGain_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGain_SimpleList_IsInstantiated = True
            Return _taxCapitalGain_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' TaxCapitalGainProperty has its own four-member family, tracked apart from TaxCapitalGain
    ''' even though the names overlap.
    ''' </summary>
    Public ReadOnly Property TaxCapitalGainProperty_IsInstantiated As Boolean
        Get
            Return _taxCapitalGainProperty_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainProperty As Silos.TaxCapitalGainProperty.API
        Get
            If _taxCapitalGainProperty Is Nothing Then
                _taxCapitalGainProperty = New Silos.TaxCapitalGainProperty.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGainProperty_IsInstantiated = True
            Return _taxCapitalGainProperty
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainProperty_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxCapitalGainProperty_CodeGen_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainProperty_CodeGen As Silos.TaxCapitalGainProperty_CodeGen.API
        Get
            If _taxCapitalGainProperty_CodeGen Is Nothing Then
                ' The _CodeGen variant gets the same credentials and is cached in its own field,
                ' separate from TaxCapitalGainProperty.
                _taxCapitalGainProperty_CodeGen = New Silos.TaxCapitalGainProperty_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGainProperty_CodeGen_IsInstantiated = True
            Return _taxCapitalGainProperty_CodeGen
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainProperty_List_IsInstantiated As Boolean
        Get
            Return _taxCapitalGainProperty_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainProperty_List As Silos.TaxCapitalGainProperty_List.API
        Get
            ' Once the field is filled, the constructor below is never called again for this
            ' AppDBService instance.
            If _taxCapitalGainProperty_List Is Nothing Then
                _taxCapitalGainProperty_List = New Silos.TaxCapitalGainProperty_List.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGainProperty_List_IsInstantiated = True
            Return _taxCapitalGainProperty_List
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainProperty_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxCapitalGainProperty_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainProperty_SimpleList As Silos.TaxCapitalGainProperty_SimpleList.API
        Get
            If _taxCapitalGainProperty_SimpleList Is Nothing Then
                _taxCapitalGainProperty_SimpleList = New Silos.TaxCapitalGainProperty_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGainProperty_SimpleList_IsInstantiated = True
            Return _taxCapitalGainProperty_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' The improvement family has three flags (base, _List and _SimpleList), with no _CodeGen
    ''' member among the properties here.
    ''' </summary>
    Public ReadOnly Property TaxCapitalGainPropertyImprovement_IsInstantiated As Boolean
        Get
            Return _taxCapitalGainPropertyImprovement_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainPropertyImprovement As Silos.TaxCapitalGainPropertyImprovement.API
        Get
            If _taxCapitalGainPropertyImprovement Is Nothing Then
                _taxCapitalGainPropertyImprovement = New Silos.TaxCapitalGainPropertyImprovement.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGainPropertyImprovement_IsInstantiated = True
            Return _taxCapitalGainPropertyImprovement
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainPropertyImprovement_List_IsInstantiated As Boolean
        Get
            Return _taxCapitalGainPropertyImprovement_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainPropertyImprovement_List As Silos.TaxCapitalGainPropertyImprovement_List.API
        Get
            If _taxCapitalGainPropertyImprovement_List Is Nothing Then
                ' Builds the improvement list API only when it is first asked for, using
                ' DBConnection.AppDbCredentials as it stands at that moment.
                _taxCapitalGainPropertyImprovement_List = New Silos.TaxCapitalGainPropertyImprovement_List.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGainPropertyImprovement_List_IsInstantiated = True
            Return _taxCapitalGainPropertyImprovement_List
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainPropertyImprovement_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxCapitalGainPropertyImprovement_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainPropertyImprovement_SimpleList As Silos.TaxCapitalGainPropertyImprovement_SimpleList.API
        Get
            If _taxCapitalGainPropertyImprovement_SimpleList Is Nothing Then
                _taxCapitalGainPropertyImprovement_SimpleList = New Silos.TaxCapitalGainPropertyImprovement_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGainPropertyImprovement_SimpleList_IsInstantiated = True
            Return _taxCapitalGainPropertyImprovement_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Like the improvement family, the rental-period family has base, _List and _SimpleList
    ''' members, each with its own flag.
    ''' </summary>
    Public ReadOnly Property TaxCapitalGainPropertyRentalPeriod_IsInstantiated As Boolean
        Get
            Return _taxCapitalGainPropertyRentalPeriod_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainPropertyRentalPeriod As Silos.TaxCapitalGainPropertyRentalPeriod.API
        Get
            If _taxCapitalGainPropertyRentalPeriod Is Nothing Then
                _taxCapitalGainPropertyRentalPeriod = New Silos.TaxCapitalGainPropertyRentalPeriod.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGainPropertyRentalPeriod_IsInstantiated = True
            Return _taxCapitalGainPropertyRentalPeriod
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainPropertyRentalPeriod_List_IsInstantiated As Boolean
        Get
            Return _taxCapitalGainPropertyRentalPeriod_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainPropertyRentalPeriod_List As Silos.TaxCapitalGainPropertyRentalPeriod_List.API
        Get
            If _taxCapitalGainPropertyRentalPeriod_List Is Nothing Then
                ' Same lazy pattern: the Nothing check, then construction with the shared
                ' credentials, then the flag, then the return.
                _taxCapitalGainPropertyRentalPeriod_List = New Silos.TaxCapitalGainPropertyRentalPeriod_List.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGainPropertyRentalPeriod_List_IsInstantiated = True
            Return _taxCapitalGainPropertyRentalPeriod_List
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainPropertyRentalPeriod_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxCapitalGainPropertyRentalPeriod_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCapitalGainPropertyRentalPeriod_SimpleList As Silos.TaxCapitalGainPropertyRentalPeriod_SimpleList.API
        Get
            If _taxCapitalGainPropertyRentalPeriod_SimpleList Is Nothing Then
                _taxCapitalGainPropertyRentalPeriod_SimpleList = New Silos.TaxCapitalGainPropertyRentalPeriod_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxCapitalGainPropertyRentalPeriod_SimpleList_IsInstantiated = True
            Return _taxCapitalGainPropertyRentalPeriod_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' The TaxCharityContribution flags work like the others: each is False until its own getter
    ''' has returned once.
    ''' </summary>
    Public ReadOnly Property TaxCharityContribution_IsInstantiated As Boolean
        Get
            Return _taxCharityContribution_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCharityContribution As Silos.TaxCharityContribution.API
        Get
            If _taxCharityContribution Is Nothing Then
                _taxCharityContribution = New Silos.TaxCharityContribution.API(DBConnection.AppDbCredentials)
            End If
            _taxCharityContribution_IsInstantiated = True
            Return _taxCharityContribution
        End Get
    End Property

    Public ReadOnly Property TaxCharityContribution_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxCharityContribution_CodeGen_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCharityContribution_CodeGen As Silos.TaxCharityContribution_CodeGen.API
        Get
            If _taxCharityContribution_CodeGen Is Nothing Then
                ' The first read creates the API. A failure here leaves both the field and its
                ' flag unchanged.
                _taxCharityContribution_CodeGen = New Silos.TaxCharityContribution_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxCharityContribution_CodeGen_IsInstantiated = True
            Return _taxCharityContribution_CodeGen
        End Get
    End Property

    Public ReadOnly Property TaxCharityContribution_List_IsInstantiated As Boolean
        Get
            Return _taxCharityContribution_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCharityContribution_List As Silos.TaxCharityContribution_List.API
        Get
            If _taxCharityContribution_List Is Nothing Then
                _taxCharityContribution_List = New Silos.TaxCharityContribution_List.API(DBConnection.AppDbCredentials)
            End If
            _taxCharityContribution_List_IsInstantiated = True
            Return _taxCharityContribution_List
        End Get
    End Property

    Public ReadOnly Property TaxCharityContribution_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxCharityContribution_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCharityContribution_SimpleList As Silos.TaxCharityContribution_SimpleList.API
        Get
            If _taxCharityContribution_SimpleList Is Nothing Then
                _taxCharityContribution_SimpleList = New Silos.TaxCharityContribution_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxCharityContribution_SimpleList_IsInstantiated = True
            Return _taxCharityContribution_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' The TaxCompany family has base, _List and _SimpleList, each built and flagged independently.
    ''' </summary>
    Public ReadOnly Property TaxCompany_IsInstantiated As Boolean
        Get
            Return _taxCompany_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCompany As Silos.TaxCompany.API
        Get
            If _taxCompany Is Nothing Then
                _taxCompany = New Silos.TaxCompany.API(DBConnection.AppDbCredentials)
            End If
            _taxCompany_IsInstantiated = True
            Return _taxCompany
        End Get
    End Property

    Public ReadOnly Property TaxCompany_List_IsInstantiated As Boolean
        Get
            Return _taxCompany_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCompany_List As Silos.TaxCompany_List.API
        Get
            If _taxCompany_List Is Nothing Then
                ' Cached after creation, so repeated reads of TaxCompany_List do not reconnect or
                ' rebuild through this property.
                _taxCompany_List = New Silos.TaxCompany_List.API(DBConnection.AppDbCredentials)
            End If
            _taxCompany_List_IsInstantiated = True
            Return _taxCompany_List
        End Get
    End Property

    Public ReadOnly Property TaxCompany_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxCompany_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCompany_SimpleList As Silos.TaxCompany_SimpleList.API
        Get
            If _taxCompany_SimpleList Is Nothing Then
                _taxCompany_SimpleList = New Silos.TaxCompany_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxCompany_SimpleList_IsInstantiated = True
            Return _taxCompany_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' The TaxCreditStatus flag is set by the getter below and read here without side effects.
    ''' </summary>
    Public ReadOnly Property TaxCreditStatus_IsInstantiated As Boolean
        Get
            Return _taxCreditStatus_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxCreditStatus As Silos.TaxCreditStatus.API
        Get
            If _taxCreditStatus Is Nothing Then
                _taxCreditStatus = New Silos.TaxCreditStatus.API(DBConnection.AppDbCredentials)
            End If
            _taxCreditStatus_IsInstantiated = True
            Return _taxCreditStatus
        End Get
    End Property

    ''' <summary>
    ''' The TaxDependent family has four members, and each flag reflects only its own getter.
    ''' </summary>
    Public ReadOnly Property TaxDependent_IsInstantiated As Boolean
        Get
            Return _taxDependent_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxDependent As Silos.TaxDependent.API
        Get
            If _taxDependent Is Nothing Then
                _taxDependent = New Silos.TaxDependent.API(DBConnection.AppDbCredentials)
            End If
            _taxDependent_IsInstantiated = True
            Return _taxDependent
        End Get
    End Property

    Public ReadOnly Property TaxDependent_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxDependent_CodeGen_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxDependent_CodeGen As Silos.TaxDependent_CodeGen.API
        Get
            If _taxDependent_CodeGen Is Nothing Then
                ' Separate instance from the base TaxDependent API. The constructor gets the same
                ' credentials object value current at first access.
                _taxDependent_CodeGen = New Silos.TaxDependent_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxDependent_CodeGen_IsInstantiated = True
            Return _taxDependent_CodeGen
        End Get
    End Property

    Public ReadOnly Property TaxDependent_List_IsInstantiated As Boolean
        Get
            Return _taxDependent_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxDependent_List As Silos.TaxDependent_List.API
        Get
            If _taxDependent_List Is Nothing Then
                _taxDependent_List = New Silos.TaxDependent_List.API(DBConnection.AppDbCredentials)
            End If
            _taxDependent_List_IsInstantiated = True
            Return _taxDependent_List
        End Get
    End Property

    ''' <summary>
    ''' Reads False until TaxDependent_SimpleList has been accessed and its construction has
    ''' succeeded.
    ''' </summary>
    Public ReadOnly Property TaxDependent_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxDependent_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxDependent_SimpleList As Silos.TaxDependent_SimpleList.API
        Get
            If _taxDependent_SimpleList Is Nothing Then
                _taxDependent_SimpleList = New Silos.TaxDependent_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxDependent_SimpleList_IsInstantiated = True
            Return _taxDependent_SimpleList
        End Get
    End Property

    Public ReadOnly Property TaxDependentExpense_IsInstantiated As Boolean
        Get
            Return _taxDependentExpense_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxDependentExpense As Silos.TaxDependentExpense.API
        Get
            ' Lazy creation on the first read of TaxDependentExpense, which is then reused for the
            ' life of this AppDBService.
            If _taxDependentExpense Is Nothing Then
                _taxDependentExpense = New Silos.TaxDependentExpense.API(DBConnection.AppDbCredentials)
            End If
            _taxDependentExpense_IsInstantiated = True
            Return _taxDependentExpense
        End Get
    End Property

    Public ReadOnly Property TaxDependentExpense_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxDependentExpense_CodeGen_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxDependentExpense_CodeGen As Silos.TaxDependentExpense_CodeGen.API
        Get
            If _taxDependentExpense_CodeGen Is Nothing Then
                _taxDependentExpense_CodeGen = New Silos.TaxDependentExpense_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxDependentExpense_CodeGen_IsInstantiated = True
            Return _taxDependentExpense_CodeGen
        End Get
    End Property

    Public ReadOnly Property TaxDependentExpense_List_IsInstantiated As Boolean
        Get
            Return _taxDependentExpense_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxDependentExpense_List As Silos.TaxDependentExpense_List.API
        Get
            If _taxDependentExpense_List Is Nothing Then
                _taxDependentExpense_List = New Silos.TaxDependentExpense_List.API(DBConnection.AppDbCredentials)
            End If
            _taxDependentExpense_List_IsInstantiated = True
            Return _taxDependentExpense_List
        End Get
    End Property

    ''' <summary>
    ''' The companion flag for TaxDependentExpense_SimpleList, and the last of the four
    ''' TaxDependentExpense flags.
    ''' </summary>
    Public ReadOnly Property TaxDependentExpense_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxDependentExpense_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxDependentExpense_SimpleList As Silos.TaxDependentExpense_SimpleList.API
        Get
            If _taxDependentExpense_SimpleList Is Nothing Then
                _taxDependentExpense_SimpleList = New Silos.TaxDependentExpense_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _taxDependentExpense_SimpleList_IsInstantiated = True
            Return _taxDependentExpense_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' The TaxDependentProvider flags follow the same per-API scheme. Each changes only when its
    ''' own getter runs.
    ''' </summary>
    Public ReadOnly Property TaxDependentProvider_IsInstantiated As Boolean
        Get
            Return _taxDependentProvider_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxDependentProvider As Silos.TaxDependentProvider.API
        Get
            If _taxDependentProvider Is Nothing Then
                _taxDependentProvider = New Silos.TaxDependentProvider.API(DBConnection.AppDbCredentials)
            End If
            _taxDependentProvider_IsInstantiated = True
            Return _taxDependentProvider
        End Get
    End Property

    Public ReadOnly Property TaxDependentProvider_CodeGen_IsInstantiated As Boolean
        Get
            Return _taxDependentProvider_CodeGen_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxDependentProvider_CodeGen As Silos.TaxDependentProvider_CodeGen.API
        Get
            If _taxDependentProvider_CodeGen Is Nothing Then
                ' Created once per AppDBService on first access. After that, the flag stays True
                ' and the same object is returned.
                _taxDependentProvider_CodeGen = New Silos.TaxDependentProvider_CodeGen.API(DBConnection.AppDbCredentials)
            End If
            _taxDependentProvider_CodeGen_IsInstantiated = True
            Return _taxDependentProvider_CodeGen
        End Get
    End Property

    Public ReadOnly Property TaxDependentProvider_List_IsInstantiated As Boolean
        Get
            Return _taxDependentProvider_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TaxDependentProvider_List As Silos.TaxDependentProvider_List.API
        Get
            If _taxDependentProvider_List Is Nothing Then
                ' Stored in its own field, so the _List API and the base TaxDependentProvider API
                ' never share an instance.
                _taxDependentProvider_List = New Silos.TaxDependentProvider_List.API(DBConnection.AppDbCredentials)
            End If
            _taxDependentProvider_List_IsInstantiated = True
            Return _taxDependentProvider_List
        End Get
    End Property

    ''' <summary>
    ''' Returns the TaxDependentProvider_SimpleList flag as stored. It stays at its default False
    ''' unless something sets the backing flag.
    ''' </summary>
    Public ReadOnly Property TaxDependentProvider_SimpleList_IsInstantiated As Boolean
        Get
            Return _taxDependentProvider_SimpleList_IsInstantiated
        End Get
    End Property

End Class
End Namespace
