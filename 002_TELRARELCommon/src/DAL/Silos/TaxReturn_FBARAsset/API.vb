' Reads and saves one tax return FBAR asset record through stored procedures, keeping read results
' in a shared in-memory cache. Get first drops expired entries from the cache and returns a
' matching entry by TaxReturnID. On a miss it runs the read procedure, caps the rows at a
' configured maximum, caches the table and passes the result through ApplyLinq with WebUID. Save
' checks the caller's user, role and row permissions when WebUID is given, and may read the old
' values through a Get for a change log. It then runs the save procedure, reads back the output
' TaxReturnID, expires related cache and writes the change log entry. Both methods refuse a call
' with no WebUID while row security is on, and both record activity time and hide the hourglass
' callback on every exit.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_FBARAsset

    Public Class API

        ''' <summary>
        ''' Credentials used to open a new connection on every cache miss in Get and on every Save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared across callers. Get prunes expired entries and appends fresh query results; a
        ''' thread-safe collection lets concurrent Get calls take and re-add items.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_FBARAsset"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True only when exactly one cached entry has this id, so two entries sharing an id also
        ''' give False. Ids come from Date.Now.Ticks when an entry is created.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Lookup key is TaxReturnID, compared with GeneralHelpers.ExactMatch. WebUID supplies the
        ''' user name for Finalise and is passed on to ApplyLinq.
        ''' </summary>
        Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing,
                               Optional ByVal WebUID As Integer? = Nothing) As CacheItem

            ' Starts as the miss result; a cache hit replaces it with the cached item, otherwise
            ' this object itself is filled and cached.
            Dim dataItem As New CacheItem(TaxReturnID) With {
                .ProcName = "usp_GetTaxReturn_FBARAsset",
                .RootName = "TaxReturn_FBARAsset",
                .RootDisplayName = "TDO"}

            Dim userName As String = Nothing

            ' Activity is stamped before any check, so even refused calls count.
            RENNONOR.LastActivityDateTime = Date.Now

            ' Outer Try makes HideDALHourGlass run on every exit, including the early returns
            ' below.
            Try
                ' With row security on, a call without WebUID is finalised with the last flag True
                ' and returned without touching the database or cache.
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    dataItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return dataItem
                End If

                ' The user lookup only supplies the composite name passed to Finalise; a failed
                ' lookup returns its extended error message.
                If WebUID IsNot Nothing Then
                    'Get current composite UserName
                    Dim result As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not result.Success Then
                        dataItem.Finalise(userName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return dataItem
                    End If
                    ' Reads the first row, so a successful lookup is expected to hold at least one
                    ' row.
                    userName = result.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' Pruning pass: the loop count is fixed at the start and each step takes one item,
                ' putting it back only if not yet expired. The default backing store is a queue,
                ' so each item is visited once; for example three entries with one expired leave
                ' two.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' If another caller emptied the collection first, TryTake returns False and
                    ' the step is skipped.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Return any non-expired cached datatables
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                    'Note that if we are doing MaxRows and no TaxReturnID was passed in then this would force a cache miss
                    'in such case fall through and do a real SQL Get, in such cases the returned row cache will be kept in synch in the Save
                    If item.IsMaxRows Then
                        ' Entries are scanned in descending expiry time, so when several match,
                        ' the one expiring last is returned.
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            dataItem = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            dataItem = item
                            Exit For
                        End If
                    End If
                Next

                ' Only a fresh item has no MasterData, so this branch is the cache miss path.
                If dataItem.MasterData Is Nothing Then
                    ' Ticks give the id that the default CacheExists property looks up.
                    dataItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache lifetime and row cap are all read per procedure from
                    ' DataLayer settings keyed by the read procedure's enum value.
                    dataItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_FBARAsset)
                    dataItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_FBARAsset)
                    dataItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_FBARAsset)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim ad As New SqlDataAdapter
                    Dim dt As New DataTable
                    ' Start time is handed to Finalise so the query duration can be recorded.
                    Dim startTicks As Long = Date.Now.Ticks

                    ' Parameters keeps the same SQL parameter list that is added to the command
                    ' below.
                    dataItem.Parameters = dataItem.SQLParameters

                    Try
                        ' The hourglass is shown only when the database is actually queried.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception so it reaches the general
                        ' catch with the connection's error text.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = dataItem.QueryTimeout,
                            .CommandText = dataItem.ProcName}

                        'Add parameters
                        cmd.Parameters.AddRange(dataItem.SQLParameters.ToArray)

                        ad.SelectCommand = cmd

                        ' BeginLoadData and EndLoadData suspend notifications and constraint
                        ' checks while Fill loads the rows.
                        dt.BeginLoadData()
                        ad.Fill(dt)
                        dt.EndLoadData()

                        'If the number of can rows exceeds the specified maximum then flag we are doing MaxRows
                        'Dont want the rows ordered according to cache expiry time, so if flagged as max all rows will be re-get
                        Dim totRows As Integer = dt.Rows.Count
                        ' MaxRows is nullable; if it is Nothing the comparison yields Nothing,
                        ' which If treats as False, so no capping happens. With 250 rows and
                        ' MaxRows 200, IsMaxRows is set and only the first 200 rows are kept.
                        If totRows > dataItem.MaxRows Then
                            dataItem.IsMaxRows = True
                            'Truncate the rows to the specified maximum
                            dt = dt.AsEnumerable().Take(dataItem.MaxRows.Value).CopyToDataTable
                        End If

                        'Save the data in Cache
                        dataItem.MasterData = dt
                        ' Only a successful fill is cached; failures fall to the catches before
                        ' reaching this line.
                        CacheItemList.Add(dataItem)

                        dataItem.Finalise(userName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlex As SqlException
                        ' SQL errors and other errors go to different Finalise arguments so each
                        ' is reported in its own slot.
                        dataItem.Finalise(userName, startTicks, Nothing, Nothing, sqlex, False)

                    Catch ex As Exception
                        dataItem.Finalise(userName, startTicks, Nothing, ex, Nothing, False)

                    Finally
                        ' Connection and adapter are released whether or not the fill succeeded.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        ad.Dispose()
                    End Try

                    ' A failed query returns here, skipping the max-rows handler and ApplyLinq.
                    If Not dataItem.Success Then Return dataItem
                End If

                ' The max-rows handler is told about capped results whether they came from cache
                ' or a fresh query.
                If dataItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(dataItem)

                ' The returned value is what ApplyLinq produces for this WebUID, not the cached
                ' item itself.
                Return dataItem.ApplyLinq(WebUID)

            Finally
                ' Runs on every exit, including the refusals that never showed the hourglass.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' A Nothing TaxReturnID means insert, otherwise edit. ClientID is used only for the row
        ''' security check and is not sent to the procedure.
        ''' </summary>
        Public Function Save(ByVal TaxReturnID As Integer?,
                              ByVal ForeignAccountYNAnswerID As Integer?,
                              ByVal FBARAssetYNAnswerID As Integer?,
                              ByVal FBARFiledYNAnswerID As Integer?,
                              ByVal FBARFilingReqYNAnswerID As Integer?,
                              Optional ByVal WebUID As Integer? = Nothing,
                              Optional ByVal ClientID As Integer? = Nothing) As ProcResult

            Dim params As New List(Of SqlParameter)
            Dim userName As String = Nothing
            ' editMode decides whether old values are fetched for the change log and whether the
            ' log action is edit or insert.
            Dim editMode As Boolean = TaxReturnID IsNot Nothing
            ' Starts from the global flag; a known user's own flag replaces it below.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                'Add SQL parameters from the specified method arguments
                params.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnID))
                ' TaxReturnID, added just above, is InputOutput so the procedure can return the
                ' id; the answer ids here are input only.
                params.Add(Helpers.ParameterHelper.CreateParameter("ForeignAccountYNAnswerID", SqlDbType.Int, ParameterDirection.Input, ForeignAccountYNAnswerID))
                params.Add(Helpers.ParameterHelper.CreateParameter("FBARAssetYNAnswerID", SqlDbType.Int, ParameterDirection.Input, FBARAssetYNAnswerID))
                params.Add(Helpers.ParameterHelper.CreateParameter("FBARFiledYNAnswerID", SqlDbType.Int, ParameterDirection.Input, FBARFiledYNAnswerID))
                params.Add(Helpers.ParameterHelper.CreateParameter("FBARFilingReqYNAnswerID", SqlDbType.Int, ParameterDirection.Input, FBARFilingReqYNAnswerID))
                ' WebUID is sent to the save procedure as well as used for the checks.
                params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                ' The result is built before the checks so even refused saves carry the procedure
                ' name and parameters.
                Dim saveResult As New ProcResult() With {
                .ProcName = "usp_SaveTaxReturn_FBARAsset",
                .RootName = "TaxReturn_FBARAsset",
                .Parameters = params,
                .ProcType = Enums.ProcType.SAVE}

                ' Same refusal as in Get when row security is on and no WebUID is given.
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    saveResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return saveResult
                End If

                If WebUID IsNot Nothing Then
                    'Get current composite UserName
                    Dim result As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not result.Success Then
                        saveResult.Finalise(userName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveResult
                    End If
                    userName = result.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' The per-user change log flag overrides the global one for this save.
                    hasChangeLog = result.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                    'Check Role Permission
                    result = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, result.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                    ' The role check uses the role id from the same user row. A failed lookup
                    ' returns its own error; an empty result is treated as missing permission.
                    If Not result.Success Then
                        saveResult.Finalise(userName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveResult
                    End If
                    If GeneralHelpers.IsEmpty(result.Data) Then
                        saveResult.Finalise(userName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return saveResult
                    End If

                    'Check Row Permission
                    result = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    ' Row permission is checked for the given ClientID and WebUID; the message is
                    ' the lookup's error when it fails.
                    If Not result.Success Then
                        saveResult.Finalise(userName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return saveResult
                    End If
                    'Cannot do the row count here because we cant refer ot the proc params directly as we can use a common save proc param
                    'and the actual table param name could differ (e.g. Colleagues needs save visibility here on ColleagueID but actually saves into the Users table)
                    If GeneralHelpers.IsEmpty(result.Data) Then
                        saveResult.Finalise(userName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return saveResult
                    End If

                End If

                ' The hourglass is shown only after every check passes; the outer Finally hides
                ' it.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' The helper is told whether this is an edit so it can phrase the collected
                ' changes.
                Dim changeLogHelper As New Helpers.ChangeLogHelper(editMode, False, False)
                Dim existingItem As CacheItem = Nothing
                Dim changeLogParentID As Integer? = Nothing
                Dim changeLogParentName As String = Nothing
                Dim existingTaxReturnID As Integer? = Nothing
                Dim existingForeignAccountYNAnswerID As Integer? = Nothing
                Dim existingFBARAssetYNAnswerID As Integer? = Nothing
                Dim existingFBARFiledYNAnswerID As Integer? = Nothing
                Dim existingFBARFilingReqYNAnswerID As Integer? = Nothing

                ' With change logging off, no old values are read and no comparisons are made.
                If hasChangeLog Then
                    If editMode Then
                        'Get existing data dependant on whether changelog is required
                        existingItem = RENNONOR.DataLayer.TaxReturn_FBARAsset.Get(TaxReturnID, WebUID)
                        ' The old values come from RENNONOR.DataLayer.TaxReturn_FBARAsset.Get,
                        ' which can answer from its cache; a failed read stops the save before any
                        ' write.
                        If Not existingItem.Success Then
                            saveResult.Finalise(Nothing, Nothing, existingItem.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return saveResult
                        End If
                        ' When no row comes back, every existing value stays Nothing, so each
                        ' field compares as newly set.
                        If GeneralHelpers.IsNotEmpty(existingItem.Data) Then
                            existingTaxReturnID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            existingForeignAccountYNAnswerID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.FOREIGNACCOUNTYNANSWERID)
                            existingFBARAssetYNAnswerID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.FBARASSETYNANSWERID)
                            existingFBARFiledYNAnswerID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.FBARFILEDYNANSWERID)
                            existingFBARFilingReqYNAnswerID = existingItem.Data.Rows(0).Field(Of Integer?)(Fields.FBARFILINGREQYNANSWERID)
                        End If
                    End If

                    'Log any changes
                    changeLogHelper.Compare("TaxReturnID", TaxReturnID, existingTaxReturnID, Nothing, Nothing, False)
                    ' Each Compare gets the new and old ids plus their display names. A name is
                    ' looked up only for a non-null id, and SafeRows with ?. yields Nothing when
                    ' the lookup has no row. Each field can cost up to two extra answer lookups.
                    changeLogHelper.Compare("Foreign Financial Accounts?", ForeignAccountYNAnswerID, existingForeignAccountYNAnswerID, If(ForeignAccountYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, ForeignAccountYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), If(existingForeignAccountYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, existingForeignAccountYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), False)
                    changeLogHelper.Compare("FBAR Above Threshold?", FBARAssetYNAnswerID, existingFBARAssetYNAnswerID, If(FBARAssetYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, FBARAssetYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), If(existingFBARAssetYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, existingFBARAssetYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), False)
                    changeLogHelper.Compare("Has Filed FBAR?", FBARFiledYNAnswerID, existingFBARFiledYNAnswerID, If(FBARFiledYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, FBARFiledYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), If(existingFBARFiledYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, existingFBARFiledYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), False)
                    changeLogHelper.Compare("Telrarel to File FBAR?", FBARFilingReqYNAnswerID, existingFBARFilingReqYNAnswerID, If(FBARFilingReqYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, FBARFilingReqYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), If(existingFBARFilingReqYNAnswerID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, existingFBARFilingReqYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(Silos.YNAnswer.Fields.YNANSWERNAME)), False)

                End If

                ' A separate connection is opened for the write; it is released in the Finally
                ' below.
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = Date.Now.Ticks

                Try
                    ' As in Get, a failed open becomes an exception with the connection's error
                    ' text.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' The command timeout comes from the save procedure's own setting, not the
                    ' read procedure's.
                    cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_FBARAsset),
                    .CommandText = saveResult.ProcName}

                    'Add parameters
                    cmd.Parameters.AddRange(params.ToArray)

                    'Execute Command
                    cmd.ExecuteNonQuery()

                    'Get ReturnValue parameter value
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        ' A save that yields no TaxReturnID is reported as a failure through the
                        ' general catch.
                        Throw New Exception("No value was returned for TaxReturnID")
                    Else
                        ' ReturnValue carries the new or existing id to callers and to the change
                        ' log step.
                        saveResult.ReturnValue = DirectCast(cmd.Parameters("@TaxReturnID").Value, Integer?)
                    End If

                    'Only need to expire the cache table that is being saved to as the sprocs expire any related cache
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_FBARAsset)

                    ' Reached only after the command ran and the id was read back.
                    saveResult.Finalise(userName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException
                    ' SQL errors and other errors go to different Finalise slots, as in Get.
                    saveResult.Finalise(userName, startTicks, Nothing, Nothing, sqlex, False)

                Catch ex As Exception
                    saveResult.Finalise(userName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    'In every case expire related cache
                    CacheExpiry.ExpireSaveRelatedCache()

                    'Update Changelog on success
                    If hasChangeLog AndAlso saveResult.Success AndAlso changeLogHelper.HasChanges Then
                        ' Runs in Finally after ExpireSaveRelatedCache, and only for a successful
                        ' save with logged changes. It re-reads the saved record to get its full
                        ' name for the log entry.
                        Dim dataCache As CacheItem = RENNONOR.DataLayer.TaxReturn_FBARAsset.Get(saveResult.ReturnValue, WebUID) 'Do not pass in clientID here, count not be used say for UserClients update
                        ' Action code is 2 for an edit and 1 for an insert. Parent id and name
                        ' stay Nothing because nothing in this method sets them.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(editMode, 2, 1), changeLogHelper.ChangeText, saveResult.ReturnValue, GeneralHelpers.SafeRows(dataCache.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), changeLogParentID, changeLogParentName, Enums.DBChangeLogKey.TaxReturn_FBARAsset, WebUID, Nothing, Nothing)
                    End If

                    'Release the connection
                    If conn IsNot Nothing Then conn.CloseConn()
                    ' The save connection is disposed whatever the outcome.
                    conn.Dispose()
                End Try

                ' Refusals and failures are returned through the same result object as successes,
                ' so callers check its success state.
                Return saveResult

            Finally
                ' Hides the hourglass on every exit from Save, including the early permission
                ' refusals.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
