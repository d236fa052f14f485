' Reads and saves one tax return's nationality record through stored procedures, keeping read
' results in an in-memory cache. Get drops expired cache entries, reuses the newest entry whose
' TaxReturnID matches, and otherwise runs the read procedure and caches the new table. Save checks
' the user's role and row permissions, records field-level differences for the change log, runs
' the save procedure and then expires related caches. Save reads the current and saved rows back
' through Get, so both methods share the cache and the same credentials.
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_Nationality

''' <summary>
''' One instance holds one credential set and one cache list, and every Get and Save on it shares
''' both.
''' </summary>
Public Class API

    ''' <summary>
    ''' Set once in the constructor and used for each connection that Get and Save open.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ' ## Begin Cache Code Used ******************************************

    Friend Property CacheItemList() As New Concurrent.BlockingCollection(Of CacheItem)
    ''' <summary>
    ''' Not read by any code in this class.
    ''' </summary>
    Friend Property CacheName() As String = "TaxReturn_Nationality"

    ''' <summary>
    ''' True only when exactly one cached item has this ID. If two items carry the same ID, the
    ''' count is 2 and the result is False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns the cached table when one matches, and otherwise loads it from the database and
    ''' caches it. Either way, the value returned is what ApplyLinq produces for the given WebUID. A
    ''' failure is reported through Finalise on the returned item rather than thrown.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        Dim _cacheItem As CacheItem
        _cacheItem = New CacheItem(TaxReturnID)
        _cacheItem.ProcName = "usp_GetTaxReturn_Nationality" 'Do not localise
        _cacheItem.RootName = "TaxReturn_Nationality" 'Do not localise
        _cacheItem.RootDisplayName = "TDO"

        Dim userNameOfLoggedOnUser As String = Nothing

        ' Updated on every call, before any security check, so refused calls also count as
        ' activity.
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' With row security switched on, a call without a WebUID gets a finalised item
            ' straight back. No user lookup, cache access or query takes place.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                _cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return _cacheItem
            End If

            'get the current user name
            If WebUID.HasValue Then
                ' The first user row supplies the composite user name, which is passed to every
                ' later Finalise call. A failed lookup ends the call with that lookup's error
                ' message.
                Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userResult.Success Then
                    _cacheItem.Finalise(userNameOfLoggedOnUser, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return _cacheItem
                End If
                userNameOfLoggedOnUser = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Sweeps out expired items. The loop count is fixed at the starting size, and
            ' BlockingCollection defaults to first-in-first-out. Each original item is therefore
            ' taken once and re-added only while its expiry is still in the future. For example,
            ' three items with one expired leave two items in their original order.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Newest expiry first, so when several items match, the most recently expiring one is
            ' reused and the search stops at the first match.
            For Each existingItem In (From item In CacheItemList
                                      Order By item.ExpiryDateTime Descending)
                If existingItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(existingItem.TaxReturnID, TaxReturnID) Then Continue For
                    _cacheItem = existingItem
                    Exit For
                Else
                    If GeneralHelpers.ExactMatch(existingItem.TaxReturnID, TaxReturnID) Then
                        _cacheItem = existingItem
                        Exit For
                    End If
                End If
            Next

            ' A MasterData of Nothing means the selected item has not been loaded. This is the
            ' cache-miss path, which fills the item and adds it to the list.
            If _cacheItem.MasterData Is Nothing Then

                ' The ID is the current tick count, so items created later get larger IDs.
                ' CacheExists looks items up by this value.
                _cacheItem.CacheItemID = Date.Now.Ticks
                ' The timeout, expiry minutes and row cap are all read from the settings for the
                ' read procedure before the query runs.
                _cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_Nationality)
                _cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_Nationality)
                _cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_Nationality)

                Dim Connection As New DAL.Framework.Connection
                Dim sqlcmd As Microsoft.Data.SqlClient.SqlCommand = Nothing
                Dim sqlDataAdaptor As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim resultTable As New DataTable
                Dim startTime As Long = DateTime.Now.Ticks

                _cacheItem.Parameters = _cacheItem.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception carrying the connection's error text, so
                    ' it ends up in the general catch below.
                    If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)

                    sqlcmd = New Microsoft.Data.SqlClient.SqlCommand
                    sqlcmd.Connection = Connection.Conn
                    sqlcmd.CommandType = CommandType.StoredProcedure
                    sqlcmd.CommandTimeout = _cacheItem.QueryTimeout
                    sqlcmd.CommandText = _cacheItem.ProcName

                    sqlcmd.Parameters.AddRange(_cacheItem.SQLParameters.ToArray)

                    sqlDataAdaptor.SelectCommand = sqlcmd
                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' while Fill loads rows. EndLoadData then turns them back on.
                    resultTable.BeginLoadData()
                    sqlDataAdaptor.Fill(resultTable)
                    resultTable.EndLoadData()

                    Dim totalRows = resultTable.Rows.Count

                    ' The table is cut to the cap and flagged. For example, with MaxRows 500 and
                    ' 650 rows returned, the first 500 rows are kept and IsMaxRows becomes True.
                    ' CopyToDataTable throws on an empty sequence, so a cap of 0 with rows present
                    ' ends in the general catch.
                    If totalRows > _cacheItem.MaxRows Then
                        _cacheItem.IsMaxRows = True
                        resultTable = resultTable.AsEnumerable.Take(_cacheItem.MaxRows).CopyToDataTable
                    End If

                    _cacheItem.MasterData = resultTable
                    ' The item is added only after a successful fill, so failed queries are never
                    ' cached.
                    CacheItemList.Add(_cacheItem)

                    _cacheItem.Finalise(userNameOfLoggedOnUser, startTime, Nothing, Nothing, Nothing, False)

                Catch sqlExp As Microsoft.Data.SqlClient.SqlException
                    _cacheItem.Finalise(userNameOfLoggedOnUser, startTime, Nothing, Nothing, sqlExp, False)
                Catch exp As Exception
                    _cacheItem.Finalise(userNameOfLoggedOnUser, startTime, Nothing, exp, Nothing, False)
                Finally
                    ' Runs whether or not the query succeeded, so the connection is closed and the
                    ' adapter disposed on every path through the load.
                    If Connection IsNot Nothing Then Connection.CloseConn()
                    Connection.Dispose()
                    sqlDataAdaptor.Dispose()
                End Try

                ' On failure, the caller gets the finalised item without the max-rows handler or
                ' ApplyLinq being run.
                If Not _cacheItem.Success Then Return _cacheItem

            End If

            ' The flag is stored on the cached item, so the handler fires for cache hits as well
            ' as fresh loads.
            If _cacheItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(_cacheItem)
            End If

            Return _cacheItem.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit, including the early returns taken before the hourglass was
            ' shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try


    End Function
    ' ## End Cache Code Used ********************************************

    Public Function Save(
        TaxReturnID As Integer?,
NationalityTypeID As Integer?,
NationalityCountry1ID As Integer?,
NationalityCountry2ID As Integer?,
NationalityCountry3ID As Integer?,
GreenCardYNAnswerID As Integer?,
LivedUSYNAnswerID As Integer?,
LivedUSStartDate As Date?,
LivedUSEndDate As Date?,
USIncomeYNAnswerID As Integer?,
VisaTypeID As Integer?,
VisaTypeText As String,
ExpatriatedYNAnswerID As Integer?,
UserDependentYNAnswerID As Integer?,
        WebUID As Integer?,
        IsProformaNationality As Boolean,
    Optional ClientID As Integer? = Nothing) As DAL.Framework.ProcResult

        ' A missing TaxReturnID marks the save as new. The change-log switch starts from the
        ' global setting and is replaced by the user's own setting when a WebUID is given.
        Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter), userNameOfLoggedOnUser As String = Nothing, isNew = Not TaxReturnID.HasValue, securityHasChangeLog = RENNONOR.HasChangeLog

        RENNONOR.LastActivityDateTime = Date.Now

        Try


            ' InputOutput lets the procedure hand back the record's ID. After execution the value
            ' is read back by the name @TaxReturnID and becomes ReturnValue.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("NationalityTypeID", SqlDbType.Int, ParameterDirection.Input, NationalityTypeID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("NationalityCountry1ID", SqlDbType.Int, ParameterDirection.Input, NationalityCountry1ID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("NationalityCountry2ID", SqlDbType.Int, ParameterDirection.Input, NationalityCountry2ID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("NationalityCountry3ID", SqlDbType.Int, ParameterDirection.Input, NationalityCountry3ID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("GreenCardYNAnswerID", SqlDbType.Int, ParameterDirection.Input, GreenCardYNAnswerID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("LivedUSYNAnswerID", SqlDbType.Int, ParameterDirection.Input, LivedUSYNAnswerID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("LivedUSStartDate", SqlDbType.Date, ParameterDirection.Input, LivedUSStartDate))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("LivedUSEndDate", SqlDbType.Date, ParameterDirection.Input, LivedUSEndDate))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("USIncomeYNAnswerID", SqlDbType.Int, ParameterDirection.Input, USIncomeYNAnswerID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("VisaTypeID", SqlDbType.Int, ParameterDirection.Input, VisaTypeID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("VisaTypeText", SqlDbType.VarChar, ParameterDirection.Input, VisaTypeText))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExpatriatedYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ExpatriatedYNAnswerID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("UserDependentYNAnswerID", SqlDbType.Int, ParameterDirection.Input, UserDependentYNAnswerID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsProformaNationality", SqlDbType.Bit, ParameterDirection.Input, IsProformaNationality))

            Dim _returnObj = New DAL.Framework.ProcResult With {
        .ProcName = "usp_SaveTaxReturn_Nationality", 'Do not localise
        .RootName = "TaxReturn_Nationality", 'Do not localise
        .Parameters = parameters,
        .ProcType = Constants.Enums.ProcType.SAVE
        }

            ' Same early exit as Get: with row security on and no WebUID, nothing is validated or
            ' saved.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                _returnObj.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return _returnObj
            End If

            ' All three permission checks run only when a WebUID is supplied. Without one, and
            ' with row security off, the save proceeds with no user name.
            If WebUID.HasValue Then
                Dim userResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userResult.Success Then
                    _returnObj.Finalise(userNameOfLoggedOnUser, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return _returnObj
                End If
                userNameOfLoggedOnUser = userResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                securityHasChangeLog = userResult.Data.Rows(0).Field(Of Boolean)(DAL.Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                ' The role check passes a fixed number and the user's role ID. An empty result
                ' means the role lacks full access, and the save is refused with a message.
                userResult = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userResult.Data.Rows(0).Field(Of Integer)(DAL.Silos.DBUser_DALSecurity.Fields.USERROLEID))
                If Not userResult.Success Then
                    _returnObj.Finalise(userNameOfLoggedOnUser, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return _returnObj
                End If
                If GeneralHelpers.IsEmpty(userResult.Data) Then
                    _returnObj.Finalise(userNameOfLoggedOnUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return _returnObj
                End If

                ' The row check covers the given ClientID for this WebUID. An empty result refuses
                ' the save.
                userResult = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not userResult.Success Then
                    _returnObj.Finalise(userNameOfLoggedOnUser, Nothing, userResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return _returnObj
                End If
                If GeneralHelpers.IsEmpty(userResult.Data) Then
                    _returnObj.Finalise(userNameOfLoggedOnUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return _returnObj
                End If
            End If

            ' Shown before the change-log lookups, because those can run many reads. The outer
            ' Finally hides it again.
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim changeLog As New DAL.Helpers.ChangeLogHelper(Not isNew, False, False)
            ' All originals start as Nothing, and for a new record they stay that way, so each
            ' supplied value is compared against Nothing. The Boolean original is False, because
            ' Nothing converts to False for a Boolean.
            Dim originalData As CacheItem = Nothing, contextKeyValue As Integer? = Nothing, contextName As String = Nothing, _originalNationalityTaxReturnIDv As Integer? = Nothing, _originalNationalityNationalityTypeIDv As Integer? = Nothing, _originalNationalityCountry1IDv As Integer? = Nothing, _originalNationalityCountry2IDv As Integer? = Nothing, _originalNationalityCountry3IDv As Integer? = Nothing, _originalNationalityGreenCardYNAnswerIDv As Integer? = Nothing, _originalNationalityLivedUSYNAnswerIDv As Integer? = Nothing, _originalNationalityLivedUSStartDatev As Date? = Nothing, _originalNationalityLivedUSEndDatev As Date? = Nothing, _originalNationalityUSIncomeYNAnswerIDv As Integer? = Nothing, _originalNationalityVisaTypeIDv As Integer? = Nothing, _originalNationalityVisaTypeTextv As String = Nothing, _originalNationalityExpatriatedYNAnswerIDv As Integer? = Nothing, _originalNationalityUserDependentYNAnswerIDv As Integer? = Nothing, _originalNationalityIsProformaNationalityv As Boolean = Nothing

            If securityHasChangeLog Then
                If isNew Then
                Else
                    ' The original row is fetched through Get, so it may come from the cache and
                    ' is subject to Get's own security checks. A failure aborts before anything is
                    ' written.
                    originalData = RENNONOR.DataLayer.TaxReturn_Nationality.Get(TaxReturnID, WebUID)
                    If Not originalData.Success Then
                        _returnObj.Finalise(Nothing, Nothing, originalData.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return _returnObj
                    End If

                    ' When no row comes back, the originals keep their defaults, and every
                    ' supplied value will show as a change.
                    If GeneralHelpers.IsNotEmpty(originalData.Data) Then
                        _originalNationalityTaxReturnIDv = originalData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        _originalNationalityNationalityTypeIDv = originalData.Data.Rows(0).Field(Of Integer?)(Fields.NATIONALITYTYPEID)
                        _originalNationalityCountry1IDv = originalData.Data.Rows(0).Field(Of Integer?)(Fields.NATIONALITYCOUNTRY1ID)
                        _originalNationalityCountry2IDv = originalData.Data.Rows(0).Field(Of Integer?)(Fields.NATIONALITYCOUNTRY2ID)
                        _originalNationalityCountry3IDv = originalData.Data.Rows(0).Field(Of Integer?)(Fields.NATIONALITYCOUNTRY3ID)
                        _originalNationalityGreenCardYNAnswerIDv = originalData.Data.Rows(0).Field(Of Integer?)(Fields.GREENCARDYNANSWERID)
                        _originalNationalityLivedUSYNAnswerIDv = originalData.Data.Rows(0).Field(Of Integer?)(Fields.LIVEDUSYNANSWERID)
                        _originalNationalityLivedUSStartDatev = originalData.Data.Rows(0).Field(Of Date?)(Fields.LIVEDUSSTARTDATE)
                        _originalNationalityLivedUSEndDatev = originalData.Data.Rows(0).Field(Of Date?)(Fields.LIVEDUSENDDATE)
                        _originalNationalityUSIncomeYNAnswerIDv = originalData.Data.Rows(0).Field(Of Integer?)(Fields.USINCOMEYNANSWERID)
                        _originalNationalityVisaTypeIDv = originalData.Data.Rows(0).Field(Of Integer?)(Fields.VISATYPEID)
                        _originalNationalityVisaTypeTextv = originalData.Data.Rows(0).Field(Of String)(Fields.VISATYPETEXT)
                        _originalNationalityExpatriatedYNAnswerIDv = originalData.Data.Rows(0).Field(Of Integer?)(Fields.EXPATRIATEDYNANSWERID)
                        _originalNationalityUserDependentYNAnswerIDv = originalData.Data.Rows(0).Field(Of Integer?)(Fields.USERDEPENDENTYNANSWERID)
                        _originalNationalityIsProformaNationalityv = originalData.Data.Rows(0).Field(Of Boolean)(Fields.ISPROFORMANATIONALITY)
                    End If
                End If

                ' Each Compare receives the new and old IDs plus display names looked up for both.
                ' A lookup runs only for a non-null ID, and SafeRows with ?. turns a missing row
                ' into Nothing. For example, VisaTypeID 3 against an original of 5 looks up both
                ' visa type names.
                changeLog.Compare(Of Integer?)("TaxReturnID", TaxReturnID, _originalNationalityTaxReturnIDv, Nothing, Nothing, False)
                changeLog.Compare(Of Integer?)("Nationality Type", NationalityTypeID, _originalNationalityNationalityTypeIDv, If(NationalityTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.NationalityType.Get(NationalityTypeID, WebUID).Data, 0)?.Field(Of String)(NationalityType.Fields.NATIONALITYTYPENAME)), If(_originalNationalityNationalityTypeIDv Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.NationalityType.Get(_originalNationalityNationalityTypeIDv, WebUID).Data, 0)?.Field(Of String)(NationalityType.Fields.NATIONALITYTYPENAME)), False)
                changeLog.Compare(Of Integer?)("Other Nationality 1", NationalityCountry1ID, _originalNationalityCountry1IDv, If(NationalityCountry1ID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(NationalityCountry1ID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME)), If(_originalNationalityCountry1IDv Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(_originalNationalityCountry1IDv, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME)), False)
                changeLog.Compare(Of Integer?)("Other Nationality 2", NationalityCountry2ID, _originalNationalityCountry2IDv, If(NationalityCountry2ID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(NationalityCountry2ID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME)), If(_originalNationalityCountry2IDv Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(_originalNationalityCountry2IDv, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME)), False)
                changeLog.Compare(Of Integer?)("Other Nationality 3", NationalityCountry3ID, _originalNationalityCountry3IDv, If(NationalityCountry3ID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(NationalityCountry3ID, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME)), If(_originalNationalityCountry3IDv Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Country.Get(_originalNationalityCountry3IDv, False, False, False, WebUID).Data, 0)?.Field(Of String)(Country.Fields.COUNTRYNAME)), False)
                changeLog.Compare(Of Integer?)("Green Card Holder?", GreenCardYNAnswerID, _originalNationalityGreenCardYNAnswerIDv, If(GreenCardYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, GreenCardYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), If(_originalNationalityGreenCardYNAnswerIDv Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, _originalNationalityGreenCardYNAnswerIDv, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                changeLog.Compare(Of Integer?)("Lived in US?", LivedUSYNAnswerID, _originalNationalityLivedUSYNAnswerIDv, If(LivedUSYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, LivedUSYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), If(_originalNationalityLivedUSYNAnswerIDv Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, _originalNationalityLivedUSYNAnswerIDv, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                changeLog.Compare(Of Date?)("Lived in US Start Date", LivedUSStartDate, _originalNationalityLivedUSStartDatev, Nothing, Nothing, True)
                changeLog.Compare(Of Date?)("Lived in US End Date", LivedUSEndDate, _originalNationalityLivedUSEndDatev, Nothing, Nothing, True)
                changeLog.Compare(Of Integer?)("US Income?", USIncomeYNAnswerID, _originalNationalityUSIncomeYNAnswerIDv, If(USIncomeYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, USIncomeYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), If(_originalNationalityUSIncomeYNAnswerIDv Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, _originalNationalityUSIncomeYNAnswerIDv, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                changeLog.Compare(Of Integer?)("Visa Type", VisaTypeID, _originalNationalityVisaTypeIDv, If(VisaTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.VisaType.Get(VisaTypeID, WebUID).Data, 0)?.Field(Of String)(VisaType.Fields.VISATYPENAME)), If(_originalNationalityVisaTypeIDv Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.VisaType.Get(_originalNationalityVisaTypeIDv, WebUID).Data, 0)?.Field(Of String)(VisaType.Fields.VISATYPENAME)), False)
                changeLog.Compare(Of String)("Other Visa Type", VisaTypeText, _originalNationalityVisaTypeTextv, Nothing, Nothing, False)
                changeLog.Compare(Of Integer?)("Expatriated?", ExpatriatedYNAnswerID, _originalNationalityExpatriatedYNAnswerIDv, If(ExpatriatedYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, ExpatriatedYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), If(_originalNationalityExpatriatedYNAnswerIDv Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, _originalNationalityExpatriatedYNAnswerIDv, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                changeLog.Compare(Of Integer?)("Dependent on other TDO?", UserDependentYNAnswerID, _originalNationalityUserDependentYNAnswerIDv, If(UserDependentYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, UserDependentYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), If(_originalNationalityUserDependentYNAnswerIDv Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, _originalNationalityUserDependentYNAnswerIDv, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME)), False)
                ' For a new record, False is compared against the default False, so passing False
                ' records no difference for this field.
                changeLog.Compare(Of Boolean)("Proforma Nationality?", IsProformaNationality, _originalNationalityIsProformaNationalityv, Nothing, Nothing, False)
            End If


            Dim DBConn As New DAL.Framework.Connection
            Dim sqlcmd As Microsoft.Data.SqlClient.SqlCommand = Nothing
            Dim startTime As Long = DateTime.Now.Ticks

            Try

                If Not DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConn.ConnectionError)

                sqlcmd = New Microsoft.Data.SqlClient.SqlCommand
                sqlcmd.Connection = DBConn.Conn
                sqlcmd.CommandType = CommandType.StoredProcedure
                ' The save uses the save procedure's own timeout setting, not the read procedure's
                ' timeout held on cached items.
                sqlcmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturn_Nationality)
                sqlcmd.CommandText = _returnObj.ProcName
                sqlcmd.Parameters.AddRange(parameters.ToArray)


                sqlcmd.ExecuteNonQuery()

                ' A DBNull output is turned into an exception, so the general catch finalises the
                ' result with that error instead of setting ReturnValue.
                If sqlcmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnID")
                ' The boxed Integer unboxes to Integer? through DirectCast, giving ReturnValue the
                ' saved record's ID, including a newly created one.
                _returnObj.ReturnValue = DirectCast(sqlcmd.Parameters("@TaxReturnID").Value, Integer?)


                ' The web-cache expiry save is recorded only when not running as web.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturn_Nationality)

                _returnObj.Finalise(userNameOfLoggedOnUser, startTime, Nothing, Nothing, Nothing, False)
            Catch SQLExp As Microsoft.Data.SqlClient.SqlException
                _returnObj.Finalise(userNameOfLoggedOnUser, startTime, Nothing, Nothing, SQLExp, False)
            Catch Exp As Exception
                _returnObj.Finalise(userNameOfLoggedOnUser, startTime, Nothing, Exp, Nothing, False)
            Finally

                ' Related cache expiry runs in Finally, so it happens whether the save succeeded
                ' or failed.
                CacheExpiry.ExpireSaveRelatedCache()

                ' The change log is written only for a successful save with real differences. The
                ' saved row is re-read by ReturnValue to take its full-name field as the label, so
                ' new records are logged under their new ID. The context key and context name are
                ' still Nothing at this point.
                If securityHasChangeLog AndAlso _returnObj.Success AndAlso changeLog.HasChanges Then

                    Dim savedData As CacheItem = RENNONOR.DataLayer.TaxReturn_Nationality.Get(_returnObj.ReturnValue, WebUID)
                    'Yes - Not re-validating userresult after this point
                    RENNONOR.DataLayer.ChangeLog.Save(
                        Nothing,
                        If(isNew, Constants.Enums.SaveType.NewItem, Constants.Enums.SaveType.Update),
                        changeLog.ChangeText,
                        _returnObj.ReturnValue,
                        GeneralHelpers.SafeRows(savedData.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME),
                        contextKeyValue,
                        contextName,
                        Constants.Enums.DBChangeLogKey.TaxReturn_Nationality,
                        WebUID,
                        Nothing,
                        Nothing)
                End If

                ' The connection is closed and disposed after the change-log write, on every
                ' outcome.
                If DBConn IsNot Nothing Then DBConn.CloseConn()
                DBConn.Dispose()

            End Try

            ' Success or failure is carried on the returned ProcResult through Finalise, not
            ' thrown to the caller.
            Return _returnObj

        Finally
            ' Hides the hourglass on every exit from Save, including the permission refusals taken
            ' before it was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
