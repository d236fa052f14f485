' Reads, saves and deletes tax home history rows through stored procedures, and keeps read results
' in a time-limited in-memory cache. Get reuses a cached table that matches the requested ID;
' otherwise it runs the query, trims the rows to the configured limit and caches the table, then
' hands the item to ApplyLinq. Save and Delete share one gate: with row security on, a missing
' WebUID ends the call at once, and a given WebUID must pass a user lookup, a role check and a row
' check before any database work. When change logging is on, both read the current row through Get
' before writing so they can record what changed, and both expire related cache in their Finally
' blocks. Each public method stamps the last-activity time and pairs the hour-glass show with a
' hide in an outer Finally.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxHomeHistory

Public Class API
    ''' <summary>
    ''' Set once in the constructor and used each time a connection is opened, by all three methods.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every call on this instance. The blocking collection lets concurrent calls add and
    ''' take safely, but the expiry purge in Get takes and re-adds items, so insertion order is not
    ''' kept.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxHomeHistory"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID. Zero matches gives False, and so
            ' would two items that share an ID.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a cached result for TaxHomeHistoryID when one is present and unexpired; otherwise it
    ''' queries usp_GetTaxHomeHistory and caches the table. A failed query is returned without being
    ''' cached. A Nothing ID is matched through ExactMatch like any other value, so it has its own
    ''' cache entry.
    ''' </summary>
    Public Function [Get](Optional ByVal TaxHomeHistoryID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
        ' A fresh item keyed on the requested ID. It is used only when the search below finds no
        ' cached match to put in its place.
        Dim cachedMetaData As CacheItem = New CacheItem(TaxHomeHistoryID)

        cachedMetaData.ProcName = "usp_GetTaxHomeHistory"
        cachedMetaData.RootName = "TaxHomeHistory"
        cachedMetaData.RootDisplayName = "Tax Home History"

        Dim userName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' Under row security, a call without a WebUID is finalised with only the last flag set
            ' and returns before any user lookup or query.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                cachedMetaData.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cachedMetaData
            End If

            If WebUID.HasValue Then
                ' A failed user lookup is passed back to the caller through its
                ' ExtendedErrorMessage, with no query run.
                Dim userNameCache As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not userNameCache.Success Then
                    cachedMetaData.Finalise(userName, Nothing, userNameCache.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cachedMetaData
                End If
                ' Reads the first row only, so it expects a successful lookup to return at least
                ' one row for the WebUID.
                userName = userNameCache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Remove expired items from the cache.
            For n = 1 To CacheItemList.Count
                ' The loop bound is read once, so each item present at the start is taken once and
                ' put back only if it is still unexpired. Example: three items, one expired, gives
                ' three takes and two adds, leaving Count at 2.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Find a match - by ID only.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                ' Both branches apply the same ID test, so a match depends only on ExactMatch.
                ' Ordering by expiry, latest first, means the newest matching entry wins when
                ' there are several.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxHomeHistoryID, TaxHomeHistoryID) Then
                        cachedMetaData = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.TaxHomeHistoryID, TaxHomeHistoryID) Then
                        cachedMetaData = item
                        Exit For
                    End If
                End If
            Next

            ' MasterData is still Nothing only when no cached item replaced the fresh one, and
            ' that is the signal to query the database.
            If cachedMetaData.MasterData Is Nothing Then
                ' Create a new item to be added to the cache.
                cachedMetaData.CacheItemID = DateTime.Now.Ticks
                ' Timeout, cache lifetime and row limit are looked up per stored procedure, so
                ' each new cache entry carries the settings that applied when it was filled.
                cachedMetaData.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxHomeHistory)
                cachedMetaData.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxHomeHistory)
                cachedMetaData.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxHomeHistory)

                Dim conn As Connection = New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim sqlAdapter As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
                Dim dataTable As DataTable = New DataTable
                ' Start time of the query, passed to Finalise on success and on failure so the
                ' result can carry timing.
                Dim queryTimTicks As Long = DateTime.Now.Ticks

                '-------------------------------------------------------------------------------------------------------
                'DO NOT EVER USE AN AUTO-PROPERTY AS A PARAMETER. e.g. cachedMetaData.Parameters.AddRange(x.Parameters)
                '-------------------------------------------------------------------------------------------------------
                cachedMetaData.Parameters = cachedMetaData.SQLParameters

                Try

                    ' Shown only on a cache miss; the outer Finally hides it on every exit,
                    ' including cache hits and early returns.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes a general exception, so it is finalised through the
                    ' general catch below and not the SqlException one.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn,
                                                         .CommandType = CommandType.StoredProcedure,
                                                         .CommandTimeout = cachedMetaData.QueryTimeout,
                                                         .CommandText = cachedMetaData.ProcName}

                    cmd.Parameters.AddRange(cachedMetaData.SQLParameters.ToArray)
                    sqlAdapter.SelectCommand = cmd
                    ' Notifications and constraints are suspended while Fill loads the rows and
                    ' restored by EndLoadData.
                    dataTable.BeginLoadData()
                    sqlAdapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    ' With a limit of 500 and 650 rows returned, IsMaxRows is set and only the
                    ' first 500 rows are copied into the table that is cached. If MaxRows has no
                    ' value, the comparison is not True, so no trimming happens.
                    If dataTable.Rows.Count > cachedMetaData.MaxRows Then
                        cachedMetaData.IsMaxRows = True
                        dataTable = (From rws In dataTable Take cachedMetaData.MaxRows.Value).CopyToDataTable
                    End If

                    ' Only a successful fill reaches these lines, so the cache never holds a
                    ' failed result, and the item is added before Finalise runs on it.
                    cachedMetaData.MasterData = dataTable
                    CacheItemList.Add(cachedMetaData)
                    cachedMetaData.Finalise(userName, queryTimTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlClient.SqlException
                    ' SQL errors go in a separate Finalise argument from other exceptions, so
                    ' callers can tell them apart.
                    cachedMetaData.Finalise(userName, queryTimTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    cachedMetaData.Finalise(userName, queryTimTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether the fill worked or not, so the connection and adapter are
                    ' released on every path.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    sqlAdapter.Dispose()
                End Try

                ' A failed query returns here, skipping the max-rows callback and ApplyLinq.
                If Not cachedMetaData.Success Then Return cachedMetaData
            End If

            ' Fires for cached and fresh results alike, so the caller is told about a truncated
            ' table every time it is served.
            If cachedMetaData.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cachedMetaData)
            ' The cached item stays in the list as it is; the caller gets whatever ApplyLinq
            ' produces from it for this WebUID.
            Return cachedMetaData.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit from Get, including the row-security and user-lookup returns.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Inserts when TaxHomeHistoryID is Nothing and updates when it has a value; ReturnValue
    ''' carries the ID that the procedure writes back.
    ''' </summary>
    Public Function Save(ByVal TaxHomeHistoryID As Integer?, ByVal TaxReturnID As Integer?, ByVal TSJTypeID As Integer?, ByVal CountryID As Integer?, ByVal StartDate As Date?, Optional ByVal WebUID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing) As ProcResult
        Dim sqlParameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
        Dim userName As String = Nothing
        Dim IsUpdate As Boolean = TaxHomeHistoryID.HasValue
        ' A starting value only; a given WebUID replaces it with the user's own setting.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        Dim saveResult As ProcResult

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' InputOutput so the procedure can write the saved row's ID back; it is read after
            ' ExecuteNonQuery.
            sqlParameters.Add(ParameterHelper.CreateParameter("TaxHomeHistoryID", SqlDbType.Int, ParameterDirection.InputOutput, TaxHomeHistoryID))
            sqlParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            sqlParameters.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
            sqlParameters.Add(ParameterHelper.CreateParameter("CountryID", SqlDbType.Int, ParameterDirection.Input, CountryID))
            sqlParameters.Add(ParameterHelper.CreateParameter("StartDate", SqlDbType.Date, ParameterDirection.Input, StartDate))
            sqlParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            saveResult = New ProcResult With {
                .ProcName = "usp_SaveTaxHomeHistory",
                .RootName = "TaxHomeHistory",
                .Parameters = sqlParameters,
                .ProcType = Constants.Enums.ProcType.SAVE}

            ' Same gate as Get: under row security, a save without a WebUID is finalised at once
            ' and nothing is written.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                saveResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return saveResult
            End If

            If WebUID.HasValue Then
                Dim cacheUserName As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not cacheUserName.Success Then
                    saveResult.Finalise(userName, Nothing, cacheUserName.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return saveResult
                End If
                userName = cacheUserName.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                ' The user's own setting replaces the RENNONOR default whenever a WebUID is given.
                hasChangeLog = cacheUserName.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                ' Role check using the fixed value 561 and the user's role ID. A successful but
                ' empty result means no permission, and that gives a separate message from a
                ' failed lookup.
                Dim cacheRole = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561,
                                                                                   cacheUserName.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not cacheRole.Success Then
                    saveResult.Finalise(userName, Nothing, cacheRole.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return saveResult
                End If
                If cacheRole.Data.IsEmpty Then
                    saveResult.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return saveResult
                End If
                ' Row check against ClientID for this user; as with the role check, an empty
                ' result refuses the save.
                cacheRole = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not cacheRole.Success Then
                    saveResult.Finalise(userName, Nothing, cacheRole.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return saveResult
                End If
                If cacheRole.Data.IsEmpty Then
                    saveResult.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return saveResult
                End If
            End If

            ' Shown only once every check has passed; the outer Finally hides it on every path.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' The first flag follows IsUpdate, so the helper is told whether this save is an
            ' update or an insert.
            Dim changeLogger As ChangeLogHelper = New ChangeLogHelper(IsUpdate, False, False)
            Dim dsTaxHomeHistory As CacheItem = Nothing
            Dim TaxReturnIDLoadOnly As Integer? = Nothing
            Dim TaxReturnFullNameLoadOnly As String = Nothing
            ' These keep the values stored before the save. For an insert, or when no row is
            ' found, they stay Nothing, so each supplied value is compared against Nothing.
            Dim TaxHomeHistoryIDStorage As Integer? = Nothing
            Dim TaxReturnIDStorage As Integer? = Nothing
            Dim TSJTypeIDStorage As Integer? = Nothing
            Dim CountryIDStorage As Integer? = Nothing
            Dim StartDateStorage As Date? = Nothing

            If hasChangeLog Then

                If IsUpdate Then

                    ' Goes through the DataLayer Get, so the old values may come from cache and
                    ' not from a fresh query.
                    dsTaxHomeHistory = RENNONOR.DataLayer.TaxHomeHistory.Get(TaxHomeHistoryID, WebUID)
                    If Not dsTaxHomeHistory.Success Then
                        saveResult.Finalise(Nothing, Nothing, dsTaxHomeHistory.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveResult
                    End If

                    ' A successful but empty read leaves every stored value as Nothing, and the
                    ' change log then treats the update like an insert.
                    If dsTaxHomeHistory.Data.IsNotEmpty Then

                        TaxHomeHistoryIDStorage = dsTaxHomeHistory.Data.Rows(0).Field(Of Integer?)(Fields.TAXHOMEHISTORYID)
                        TaxReturnIDStorage = dsTaxHomeHistory.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                        TSJTypeIDStorage = dsTaxHomeHistory.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                        CountryIDStorage = dsTaxHomeHistory.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
                        StartDateStorage = dsTaxHomeHistory.Data.Rows(0).Field(Of Date?)(Fields.STARTDATE)

                    End If

                End If

                changeLogger.Compare("TaxHomeHistoryID", TaxHomeHistoryID, TaxHomeHistoryIDStorage, Nothing, Nothing, False)
                changeLogger.Compare("TaxReturnID", TaxReturnID, TaxReturnIDStorage, Nothing, Nothing, False)
                ' For the type and country, display names are looked up for both the new and the
                ' stored IDs so the log shows readable text; each lookup is skipped when its ID
                ' has no value.
                changeLogger.Compare("Taxpayer or Spouse", TSJTypeID, TSJTypeIDStorage, If(TSJTypeID.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), If(TSJTypeIDStorage.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeIDStorage, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
                changeLogger.Compare("Country", CountryID, CountryIDStorage, If(CountryID.HasValue, RENNONOR.DataLayer.Country.Get(CountryID, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), If(CountryIDStorage.HasValue, RENNONOR.DataLayer.Country.Get(CountryIDStorage, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), False)
                ' Start Date is the only field compared with the last flag set to True.
                changeLogger.Compare("Start Date", StartDate, StartDateStorage, Nothing, Nothing, True)

            End If

            Dim conn As Connection = New Connection
            Dim queryTimeTicks As Long = DateTime.Now.Ticks

            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                ' The timeout comes from the per-procedure setting for the save procedure, not
                ' from a cache item.
                Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand With {.Connection = conn.Conn,
                                                                                 .CommandType = CommandType.StoredProcedure,
                                                                                 .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxHomeHistory),
                                                                                 .CommandText = saveResult.ProcName}

                cmd.Parameters.AddRange(sqlParameters.ToArray)
                cmd.ExecuteNonQuery()

                ' Looks the output up by the '@'-prefixed name, so it relies on CreateParameter
                ' naming the parameter that way. If the procedure returns no ID, the result is
                ' finalised as a general error.
                If cmd.Parameters("@TaxHomeHistoryID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxHomeHistoryID")
                End If

                saveResult.ReturnValue = DirectCast(cmd.Parameters("@TaxHomeHistoryID").Value, Integer?)

                ' Outside the web, a cache-expiry entry for the save procedure is recorded through
                ' DBWebCacheExpiry.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxHomeHistory)

                saveResult.Finalise(userName, queryTimeTicks, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlClient.SqlException
                saveResult.Finalise(userName, queryTimeTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                saveResult.Finalise(userName, queryTimeTicks, Nothing, ex, Nothing, False)
            Finally
                ' Related cache is expired on success and on failure alike.
                CacheExpiry.ExpireSaveRelatedCache()
                ' Written only after a successful save that changed something. The saved row is
                ' read back by ReturnValue to get its full name and tax return, and the log type
                ' is 2 for an update and 1 for an insert.
                If hasChangeLog AndAlso saveResult.Success AndAlso changeLogger.HasChanges Then
                    Dim dtTaxHomeHistory = RENNONOR.DataLayer.TaxHomeHistory.Get(saveResult.ReturnValue, WebUID)
                    TaxReturnIDLoadOnly = dtTaxHomeHistory.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                    If TaxReturnIDLoadOnly.HasValue Then
                        TaxReturnFullNameLoadOnly = RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturnIDLoadOnly, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsUpdate, 2, 1), changeLogger.ChangeText, saveResult.ReturnValue, dtTaxHomeHistory.Data.SafeRows(0)?.Field(Of String)(Fields.TAXHOMEHISTORYFULLNAME), TaxReturnIDLoadOnly, TaxReturnFullNameLoadOnly, Constants.Enums.DBChangeLogKey.TaxHomeHistory, WebUID, Nothing, Nothing)
                End If
                ' Closes and disposes the connection on every path once the open has been
                ' attempted.
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return saveResult

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Deletes by ID after the same gate and checks as Save. When change logging is on, it reads
    ''' the row beforehand, because the row is gone once the procedure has run.
    ''' </summary>
    Public Function Delete(ByVal TaxHomeHistoryID As Integer?, Optional ByVal WebUID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing) As ProcResult
        Dim sqlParameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
        Dim userName As String = Nothing
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        Dim deleteResult As ProcResult

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' Input only here, since the procedure writes nothing back for a delete.
            sqlParameters.Add(ParameterHelper.CreateParameter("TaxHomeHistoryID", SqlDbType.Int, ParameterDirection.Input, TaxHomeHistoryID))
            sqlParameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            deleteResult = New ProcResult With {
                .ProcName = "usp_DeleteTaxHomeHistory",
                .RootName = "TaxHomeHistory",
                .Parameters = sqlParameters,
                .ProcType = Constants.Enums.ProcType.DELETE}

            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                deleteResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return deleteResult
            End If

            If WebUID.HasValue Then
                Dim cacheUserName As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not cacheUserName.Success Then
                    deleteResult.Finalise(userName, Nothing, cacheUserName.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return deleteResult
                End If
                userName = cacheUserName.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                hasChangeLog = cacheUserName.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                Dim cacheRole = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561,
                                                                                   cacheUserName.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                If Not cacheRole.Success Then
                    deleteResult.Finalise(userName, Nothing, cacheRole.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return deleteResult
                End If
                If cacheRole.Data.IsEmpty Then
                    deleteResult.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    Return deleteResult
                End If
                cacheRole = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not cacheRole.Success Then
                    deleteResult.Finalise(userName, Nothing, cacheRole.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return deleteResult
                End If
                If cacheRole.Data.IsEmpty Then
                    deleteResult.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    Return deleteResult
                End If
            End If

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' The second flag is set here, where Save sets the first one.
            Dim changeLogger As ChangeLogHelper = New ChangeLogHelper(False, True, False)
            Dim dsTaxHomeHistory As CacheItem = Nothing
            Dim TaxReturnIDLoadOnly As Integer? = Nothing
            Dim TaxReturnFullNameLoadOnly As String = Nothing
            Dim TaxHomeHistoryIDStorage As Integer? = Nothing

            If hasChangeLog Then

                ' A failed read stops the delete before the database is touched, so change logging
                ' must succeed for a delete to go ahead.
                dsTaxHomeHistory = RENNONOR.DataLayer.TaxHomeHistory.Get(TaxHomeHistoryID, WebUID)
                If Not dsTaxHomeHistory.Success Then
                    deleteResult.Finalise(Nothing, Nothing, dsTaxHomeHistory.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return deleteResult
                End If

                ' SafeRows with the null-conditional gives Nothing when the row is missing, and
                ' the tax return name lookup is then skipped.
                TaxReturnIDLoadOnly = dsTaxHomeHistory.Data.SafeRows(0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                If TaxReturnIDLoadOnly.HasValue Then
                    TaxReturnFullNameLoadOnly = RENNONOR.DataLayer.TaxReturn_Simple.Get(TaxReturnIDLoadOnly, WebUID).Data.SafeRows(0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                End If

                If dsTaxHomeHistory.Data.IsNotEmpty Then

                    TaxHomeHistoryIDStorage = dsTaxHomeHistory.Data.Rows(0).Field(Of Integer?)(Fields.TAXHOMEHISTORYID)
                    Dim TaxReturnIDStorage = dsTaxHomeHistory.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                    Dim TSJTypeIDStorage = dsTaxHomeHistory.Data.Rows(0).Field(Of Integer?)(Fields.TSJTYPEID)
                    Dim CountryIDStorage = dsTaxHomeHistory.Data.Rows(0).Field(Of Integer?)(Fields.COUNTRYID)
                    Dim StartDateStorage = dsTaxHomeHistory.Data.Rows(0).Field(Of Date?)(Fields.STARTDATE)

                    ' Each stored field is compared against Nothing as the new value, so the log
                    ' records every old value as removed.
                    changeLogger.Compare("TaxHomeHistoryID", Nothing, TaxHomeHistoryIDStorage, Nothing, Nothing, False)
                    changeLogger.Compare("TaxReturnID", Nothing, TaxReturnIDStorage, Nothing, Nothing, False)
                    changeLogger.Compare("Taxpayer or Spouse", Nothing, TSJTypeIDStorage, Nothing, If(TSJTypeIDStorage.HasValue, RENNONOR.DataLayer.TSJType.Get(TSJTypeIDStorage, False, WebUID).Data.SafeRows(0)?.Field(Of String)(TSJType.Fields.TSJTYPENAME), Nothing), False)
                    changeLogger.Compare("Country", Nothing, CountryIDStorage, Nothing, If(CountryIDStorage.HasValue, RENNONOR.DataLayer.Country.Get(CountryIDStorage, False, False, False, WebUID).Data.SafeRows(0)?.Field(Of String)(Country.Fields.COUNTRYNAME), Nothing), False)
                    changeLogger.Compare("Start Date", Nothing, StartDateStorage, Nothing, Nothing, True)

                End If

            End If

            Dim conn As Connection = New Connection
            Dim queryTimeTicks = DateTime.Now.Ticks

            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand With {.Connection = conn.Conn,
                                                                                 .CommandType = CommandType.StoredProcedure,
                                                                                 .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxHomeHistory),
                                                                                 .CommandText = deleteResult.ProcName}

                cmd.Parameters.AddRange(sqlParameters.ToArray)
                cmd.ExecuteNonQuery()

                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxHomeHistory)

                ' Logged only after ExecuteNonQuery returns without error and only when the row
                ' existed beforehand; it uses the values read before the delete.
                If hasChangeLog AndAlso dsTaxHomeHistory.Data.IsNotEmpty Then
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, changeLogger.ChangeText, TaxHomeHistoryIDStorage, dsTaxHomeHistory.Data.Rows(0).Field(Of String)(Fields.TAXHOMEHISTORYFULLNAME), TaxReturnIDLoadOnly, TaxReturnFullNameLoadOnly, Constants.Enums.DBChangeLogKey.TaxHomeHistory, WebUID, Nothing, Nothing)
                End If

                deleteResult.Finalise(userName, queryTimeTicks, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlClient.SqlException
                deleteResult.Finalise(userName, queryTimeTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                deleteResult.Finalise(userName, queryTimeTicks, Nothing, ex, Nothing, False)
            Finally
                ' Related cache is expired whether the delete worked or not.
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return deleteResult

        Finally
            ' Pairs with the show before the delete, and also runs on the early returns from the
            ' gate and checks.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
