' Reads, saves and deletes tax return file records through stored procedures, and keeps an
' in-memory cache of read results. Get first drops expired cache entries, then looks for a cached
' result whose filters cover the request, queries the database only when none does, and narrows
' the result with ApplyLinq. Save and Delete run the same checks in order: the row-security
' short-circuit, the user lookup, the role permission check and the row permission check. They
' then optionally capture change-log values before running the procedure. Both expire related
' cache afterwards, and each outer Finally calls the hide-hourglass hook, including on early
' returns.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturnFile
Public Class API

    ''' <summary>
    ''' Set once by the constructor and used for every connection opened by Get, Save and Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Thread-safe bag shared by all Get calls. Entries for different filter combinations coexist
    ''' here, and Get both prunes and appends to it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxReturnFile"

    ''' <summary>
    ''' True only when exactly one entry has this ID, so it returns False both when no entry matches
    ''' and when two entries share the ID.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id)).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' On a cache hit no database call is made. On a miss the procedure is run with the given
    ''' filters and the result is cached. Either way, callers receive what ApplyLinq returns for the
    ''' requested filters and WebUID.
    ''' </summary>
    Public Function [Get](Optional TaxReturnFileID As Integer? = Nothing,
                            Optional TaxReturnID As Integer? = Nothing,
                            Optional FileSubTypeID As Integer? = Nothing,
                            Optional WebUID As Integer? = Nothing
                         ) As CacheItem
        ' Holds the requested filters. On a cache hit this object is replaced by the cached entry,
        ' so the procedure name and settings assigned here only matter on a miss.
        Dim newItem = New CacheItem(TaxReturnFileID, TaxReturnID, FileSubTypeID)
        newItem.ProcName = "usp_GetTaxReturnFile"
        newItem.RootName = "TaxReturnFile"
        newItem.RootDisplayName = "TaxReturnFile"
        Dim UID As String = Nothing

        ' Updated before any check, so even rejected calls count as activity.
        Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' When row security is on, a call without WebUID is finalised at once (last flag True)
            ' and touches neither the database nor the cache.
            If Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                newItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return newItem
            End If

            If WebUID.HasValue Then
                ' A failed user lookup returns its error message. On success, the composite user
                ' name from the first row becomes the UID passed to every later Finalise call.
                Dim dbUser As Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbUser.Success Then
                    newItem.Finalise(UID, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing)
                    Return newItem
                Else
                    UID = dbUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            'Cleanup
            For n = 1 To CacheItemList.Count
                ' The loop bound is the count taken when the loop starts. Each pass removes one
                ' entry and re-adds it only if it has not expired. Example: with three entries,
                ' one of them expired, three take-and-add cycles leave two. If TryTake finds
                ' nothing, nothing is added.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Try and find it in the cache
            'search in descending order so that we get the ones with a maxrows first
            For Each item In (From cached In CacheItemList
                              Order By cached.ExpiryDateTime Descending)
                ' Newest expiry is checked first. Truncated (max-rows) entries hold only part of
                ' the rows, so they can satisfy a request only when all three filters match
                ' exactly; otherwise they are skipped.
                If item.IsMaxRows Then
                    'deal with this later
                    If Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnFileID, TaxReturnFileID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) AndAlso
                        Common.Helpers.GeneralHelpers.ExactMatch(item.FileSubTypeID, FileSubTypeID) Then
                        newItem = item
                        Exit For
                    Else
                        Continue For
                    End If
                Else
                    ' A complete entry matches when each of its filters is either unset, meaning
                    ' it holds rows for every value, or equal to the requested one. Example: an
                    ' entry cached with only TaxReturnID 5 serves a request for file 9 of return
                    ' 5, provided ExactMatch accepts the TaxReturnID pair.
                    If Not item.TaxReturnFileID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnFileID, TaxReturnFileID) Then
                        If Not item.TaxReturnID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            If Not item.FileSubTypeID.HasValue OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.FileSubTypeID, FileSubTypeID) Then
                                newItem = item
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

            ' A newly built item has no MasterData, so a non-null table means the loop found a
            ' cached entry.
            If newItem.MasterData Is Nothing Then	'didn't find it in the cache
                ' The tick count serves as a unique cache ID, the one CacheExists looks for.
                newItem.CacheItemID = Date.Now.Ticks

                ' Timeout, expiry minutes and row limit are looked up per procedure from the data
                ' layer, not hard-coded.
                newItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturnFile)
                newItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturnFile)
                newItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturnFile)

                Dim newConnection As New Framework.Connection, da As New SqlClient.SqlDataAdapter
                Dim cmd As SqlClient.SqlCommand
                Dim dt As New DataTable
                Dim stopwatchStarted As Long = Date.Now.Ticks

                ' Records the parameters built from the constructor's filters on the result.
                newItem.Parameters = newItem.SQLParameters

                Try
                    ' The hourglass is shown only on a cache miss, but the outer Finally hides it
                    ' on every path.
                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open is turned into an exception so that the general Catch
                    ' finalises the item with the connection error.
                    If Not newConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(newConnection.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {
                    .Connection = newConnection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = newItem.QueryTimeout,
                    .CommandText = newItem.ProcName
                }
                    cmd.Parameters.AddRange(newItem.SQLParameters.ToArray)

                    da.SelectCommand = cmd

                    ' Load notifications are suspended while Fill adds rows and restored
                    ' afterwards.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    Dim rowCount As Integer = dt.Rows.Count
                    ' Example: with MaxRows 500 and 620 rows returned, the item is flagged
                    ' IsMaxRows and keeps the first 500. If MaxRows is 0 and rows come back, Take
                    ' yields nothing and CopyToDataTable throws InvalidOperationException, which
                    ' the general Catch handles.
                    If (rowCount > newItem.MaxRows) Then
                        newItem.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(newItem.MaxRows).CopyToDataTable()
                    End If
                    newItem.MasterData = dt

                    ' Only a successful fill reaches this line, so failed queries are never
                    ' cached.
                    CacheItemList.Add(newItem)

                    newItem.Finalise(UID, stopwatchStarted)

                Catch ex As SqlClient.SqlException
                    newItem.Finalise(UID, stopwatchStarted, , , ex)

                Catch ex As Exception
                    newItem.Finalise(UID, stopwatchStarted, , ex)
                Finally
                    ' Runs whether or not the query succeeded, releasing the connection and
                    ' adapter.
                    newConnection?.CloseConn()
                    newConnection.Dispose()
                    da.Dispose()
                End Try

                ' A failed query is returned as is, skipping the max-rows hook and ApplyLinq.
                If Not newItem.Success Then
                    Return newItem
                End If
            End If
            ' The hook fires for truncated results whether they came from the cache or from the
            ' database.
            If newItem.IsMaxRows Then
                Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(newItem)
            End If
            Return newItem.ApplyLinq(TaxReturnFileID, TaxReturnID, FileSubTypeID, WebUID)
        Finally
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Inserts when TaxReturnFileID is Nothing and updates otherwise. ClientID is used only for the
    ''' row-security check. Failures are reported through the result's Success rather than thrown.
    ''' </summary>
    Public Function Save(Optional TaxReturnFileID As Integer? = Nothing,
                          Optional TaxReturnID As Integer? = Nothing,
                          Optional FileRefID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing,
                         Optional ClientID As Integer? = Nothing
                        ) As ProcResult
        'input params 
        Dim pList As New List(Of SqlClient.SqlParameter)
        Dim UID As String = Nothing
        Dim Insert As Boolean = TaxReturnFileID Is Nothing
        ' The global setting is the default; a successful user lookup overrides it with the user's
        ' own flag.
        Dim HasChangeLog As Boolean = Common.Helpers.RENNONOR.HasChangeLog

        Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            'TaxReturnFileID is an output parameter of the stored procedure
            pList.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnFileID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnFileID))
            ' TaxReturnFileID is added as InputOutput so that the procedure can return the key of
            ' an inserted row.
            pList.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            pList.Add(Helpers.ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
            pList.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ' Built before the security checks so that rejections come back in the same result
            ' shape.
            Dim newItem As New ProcResult With {
            .ProcName = "usp_SaveTaxReturnFile",
            .RootName = "TaxReturnFile",
            .Parameters = pList,
            .ProcType = DAL.Constants.Enums.ProcType.SAVE
        }

            ' Same short-circuit as in Get: no WebUID under row security means no save is
            ' attempted.
            If Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                newItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return newItem
            End If


            If WebUID.HasValue Then
                Dim dbUser As Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbUser.Success Then
                    newItem.Finalise(UID, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing)
                    Return newItem
                Else

                    UID = dbUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    HasChangeLog = dbUser.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Role check for this operation against the user's role ID. An empty result
                    ' table is treated as no permission.
                    dbUser = Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(536, dbUser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not dbUser.Success Then
                        newItem.Finalise(UID, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing)
                        Return newItem
                    End If
                    If Common.Helpers.GeneralHelpers.IsEmpty(dbUser.Data) Then
                        newItem.Finalise(UID, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing)
                        Return newItem
                    End If

                    ' Row check against ClientID for this user. An empty result table means the
                    ' user may not edit this client's data.
                    dbUser = Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not dbUser.Success Then
                        newItem.Finalise(UID, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing)
                        Return newItem
                    End If
                    If Common.Helpers.GeneralHelpers.IsEmpty(dbUser.Data) Then
                        newItem.Finalise(UID, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing)
                        Return newItem
                    End If
                End If
            End If


            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            ' The change-log helper is constructed with Not Insert, so it is told whether this is
            ' an update.
            Dim changeLog As New Helpers.ChangeLogHelper(Not Insert)
            Dim existingRow As CacheItem = Nothing
            ' original_TaxReturnID and original_TaxReturnSubType are filled after the save for the
            ' change-log entry. The names ending in an underscore hold the values from before the
            ' save for comparison.
            Dim original_TaxReturnID As Integer? = Nothing
            Dim original_TaxReturnSubType As String = Nothing
            Dim original_TaxReturnFileID As Integer? = Nothing
            Dim original_TaxReturnID_ As Integer? = Nothing
            Dim original_FileRefID_ As Integer? = Nothing


            If HasChangeLog Then
                If Not Insert Then
                    ' For updates, the current row is read through the data layer before it is
                    ' changed, so the old values can be compared.
                    existingRow = Common.Helpers.RENNONOR.DataLayer.TaxReturnFile.Get(TaxReturnFileID, Nothing, Nothing, WebUID)
                    If Not existingRow.Success Then
                        newItem.Finalise(Nothing, Nothing, existingRow.ExtendedErrorMessage, Nothing, Nothing)
                        Return newItem
                    End If

                    ' With no existing row the originals stay Nothing, so every supplied value
                    ' compares as new.
                    If Common.Helpers.GeneralHelpers.IsNotEmpty(existingRow.Data) Then
                        original_TaxReturnFileID = existingRow.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturnFile.Fields.TAXRETURNFILEID)
                        original_TaxReturnID_ = existingRow.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturnFile.Fields.TAXRETURNID)
                        original_FileRefID_ = existingRow.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturnFile.Fields.FILEREFID)
                    End If
                End If
                ' Each comparison takes the new value first and the old value second.
                changeLog.Compare("TaxReturnFileID", TaxReturnFileID, original_TaxReturnFileID)
                changeLog.Compare("TaxReturnID", TaxReturnID, original_TaxReturnID_)

                ' For FileRefID, the storage names of the new and old file refs are passed as
                ' display values. Each is looked up only when its ID has a value, and SafeRows(0)?
                ' yields Nothing when no row is found.
                changeLog.Compare("FileRefID", FileRefID, original_FileRefID_, If(FileRefID.HasValue, Common.Helpers.RENNONOR.DataLayer.FileRef.Get(FileRefID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.FileRef.Fields.FILESTORAGENAME), Nothing), If(original_FileRefID_.HasValue, Common.Helpers.RENNONOR.DataLayer.FileRef.Get(original_FileRefID_, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.FileRef.Fields.FILESTORAGENAME), Nothing))
            End If

            Dim newConnection As New Framework.Connection
            Dim cmd As SqlClient.SqlCommand
            Dim stopwatchStarted As Long = Date.Now.Ticks

            Try
                'open db connection
                If Not newConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(newConnection.ConnectionError)
                End If

                cmd = New SqlClient.SqlCommand With {
                    .Connection = newConnection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxReturnFile),
                    .CommandText = newItem.ProcName
                    }
                cmd.Parameters.AddRange(pList.ToArray)

                'execute stored procedure
                cmd.ExecuteNonQuery()

                'in the case of a save insert or update, the stored procedure returns the key field in an output parameter 
                'to deal with concurrency and dependent lookups issues with temporary database keys 
                If cmd.Parameters("@TaxReturnFileID").Value Is DBNull.Value Then
                    ' A null key is treated as failure; the general Catch finalises with this
                    ' message and ReturnValue stays unset.
                    Throw New Exception("No value was returned for TaxReturnFileID")
                Else 'sproc returns the actual primary key value
                    ' ReturnValue carries the new or existing key, which the change-log block uses
                    ' to reload the row.
                    newItem.ReturnValue = DirectCast(cmd.Parameters("@TaxReturnFileID").Value, Integer?)
                End If

                ' DBWebCacheExpiry.Save is called for this procedure only when IsWeb is false.
                If Not Common.Helpers.RENNONOR.IsWeb Then
                    Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxReturnFile)
                End If

                newItem.Finalise(UID, stopwatchStarted)

            Catch ex As SqlClient.SqlException
                newItem.Finalise(UID, stopwatchStarted, , , ex)

            Catch ex As Exception
                newItem.Finalise(UID, stopwatchStarted, , ex)

            Finally

                ' In the Finally block, so related cache is expired whether or not the save
                ' succeeded.
                CacheExpiry.ExpireSaveRelatedCache()

                ' The entry is written only after a successful save that changed something. The
                ' saved row is reloaded by ReturnValue for its FileRefFullName and TaxReturnID,
                ' and the return's full name comes from TaxReturn_Simple.
                If HasChangeLog AndAlso newItem.Success AndAlso changeLog.HasChanges Then
                    Dim newRow As CacheItem = Common.Helpers.RENNONOR.DataLayer.TaxReturnFile.Get(newItem.ReturnValue, Nothing, Nothing, WebUID)
                    original_TaxReturnID = newRow.Data.SafeRows(0)?.Field(Of Integer?)(DAL.Silos.TaxReturnFile.Fields.TAXRETURNID)
                    If original_TaxReturnID.HasValue Then
                        original_TaxReturnSubType = Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(original_TaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If
                    ' Change type 1 is passed for an insert and 2 for an update.
                    Common.Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(Insert, 1, 2), changeLog.ChangeText, newItem.ReturnValue, newRow.Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxReturnFile.Fields.FILEREFFULLNAME), original_TaxReturnID, original_TaxReturnSubType, Constants.Enums.DBChangeLogKey.TaxReturnFile, WebUID, FileRefID, Nothing)
                End If

                newConnection?.CloseConn()
                newConnection.Dispose()

            End Try

            ' Exceptions from the procedure have already been folded into the result by Finalise.
            Return newItem
        Finally
            ' Runs on every path, including early security returns where the show hook was never
            ' called.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' TaxReturnFileID is positional but nullable, and ClientID is used only for the row-security
    ''' check. Returns a ProcResult whose Success reports the outcome.
    ''' </summary>
    Public Function Delete(TaxReturnFileID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
        'input params 
        Dim pList As New List(Of SqlClient.SqlParameter)
        Dim UID As String = Nothing
        Dim HasChangeLog As Boolean = Common.Helpers.RENNONOR.HasChangeLog

        Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            'TaxReturnFileID for deletion is passed to stored procedure usp_DeleteTaxReturnFile
            pList.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnFileID", SqlDbType.Int, ParameterDirection.Input, TaxReturnFileID))
            pList.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim newItem As New ProcResult With {
            .ProcName = "usp_DeleteTaxReturnFile",
            .RootName = "TaxReturnFile",
            .Parameters = pList,
            .ProcType = DAL.Constants.Enums.ProcType.DELETE
       }

            If Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                newItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return newItem
            End If

            If WebUID.HasValue Then
                Dim dbUser As Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbUser.Success Then
                    newItem.Finalise(UID, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing)
                    Return newItem
                Else
                    UID = dbUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    HasChangeLog = dbUser.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Role check for the delete operation against the user's role ID. An empty
                    ' result table means no permission.
                    dbUser = Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, dbUser.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not dbUser.Success Then
                        newItem.Finalise(UID, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing)
                        Return newItem
                    End If
                    If Common.Helpers.GeneralHelpers.IsEmpty(dbUser.Data) Then
                        newItem.Finalise(UID, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing)
                        Return newItem
                    End If

                    ' Row check against ClientID; an empty result table rejects the delete.
                    dbUser = Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not dbUser.Success Then
                        newItem.Finalise(UID, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing)
                        Return newItem
                    End If
                    If Common.Helpers.GeneralHelpers.IsEmpty(dbUser.Data) Then
                        newItem.Finalise(UID, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing)
                        Return newItem
                    End If
                End If
            End If

            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            ' Constructed with False and True, unlike the single argument used in Save.
            Dim changeLog As New Helpers.ChangeLogHelper(False, True)
            Dim existingRow As CacheItem = Nothing
            Dim original_TaxReturnID As Integer? = Nothing
            Dim original_TaxReturnSubType As String = Nothing
            Dim original_TaxReturnFileID As Integer? = Nothing
            Dim original_TaxReturnID_ As Integer? = Nothing
            Dim original_FileRefID_ As Integer? = Nothing

            If HasChangeLog Then
                ' The row is read before the delete because it cannot be read afterwards.
                existingRow = Common.Helpers.RENNONOR.DataLayer.TaxReturnFile.Get(TaxReturnFileID, Nothing, Nothing, WebUID)
                If Not existingRow.Success Then
                    newItem.Finalise(Nothing, Nothing, existingRow.ExtendedErrorMessage, Nothing, Nothing)
                    Return newItem
                End If

                ' SafeRows(0)? leaves the TaxReturnID as Nothing when the row does not exist, and
                ' the return's full name is then not looked up.
                original_TaxReturnID = existingRow.Data.SafeRows(0)?.Field(Of Integer?)(DAL.Silos.TaxReturnFile.Fields.TAXRETURNID)
                If original_TaxReturnID.HasValue Then original_TaxReturnSubType = Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.Get(original_TaxReturnID, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                If Common.Helpers.GeneralHelpers.IsNotEmpty(existingRow.Data) Then
                    'capture values of FK existing record before deleting for changelog logic
                    original_TaxReturnFileID = existingRow.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturnFile.Fields.TAXRETURNFILEID)
                    original_TaxReturnID_ = existingRow.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturnFile.Fields.TAXRETURNID)
                    original_FileRefID_ = existingRow.Data.Rows(0).Field(Of Integer?)(DAL.Silos.TaxReturnFile.Fields.FILEREFID)
                    ' The new value is omitted, so each comparison records only the old value.
                    changeLog.Compare("TaxReturnFileID", , original_TaxReturnFileID)
                    changeLog.Compare("TaxReturnID", , original_TaxReturnID_)

                    ' Only the old file ref's storage name is supplied, since after the delete
                    ' there is no new file ref.
                    changeLog.Compare("FileRefID", , original_FileRefID_, Nothing, If(original_FileRefID_.HasValue, Common.Helpers.RENNONOR.DataLayer.FileRef.Get(original_FileRefID_, WebUID).Data.SafeRows(0)?.Field(Of String)(DAL.Silos.FileRef.Fields.FILESTORAGENAME), Nothing))
                End If
            End If

            Dim newConnection As New Framework.Connection

            Dim stopwatchStarted As Long = Date.Now.Ticks

            Try

                'open db connection
                If Not newConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(newConnection.ConnectionError)
                End If

                Dim cmd As New SqlClient.SqlCommand With {
                    .Connection = newConnection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxReturnFile),
                    .CommandText = newItem.ProcName
                }
                cmd.Parameters.AddRange(pList.ToArray)
                ' Nothing is read back from the procedure, unlike Save, which checks the returned
                ' key.
                cmd.ExecuteNonQuery()

                If Not Common.Helpers.RENNONOR.IsWeb Then
                    Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxReturnFile)
                End If

                ' Unlike Save, the entry is written inside the Try, so only after the delete has
                ' run without throwing and only when an existing row was found. It uses the D
                ' change type.
                If HasChangeLog AndAlso Common.Helpers.GeneralHelpers.IsNotEmpty(existingRow.Data) Then
                    Common.Helpers.RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, changeLog.ChangeText, original_TaxReturnFileID, existingRow.Data.Rows(0).Field(Of String)(DAL.Silos.TaxReturnFile.Fields.FILEREFFULLNAME), original_TaxReturnID, original_TaxReturnSubType, Constants.Enums.DBChangeLogKey.TaxReturnFile, WebUID, original_FileRefID_, Nothing)
                End If

                newItem.Finalise(UID, stopwatchStarted)

            Catch ex As SqlClient.SqlException
                newItem.Finalise(UID, stopwatchStarted, , , ex)

            Catch ex As Exception
                newItem.Finalise(UID, stopwatchStarted, , ex)

            Finally

                ' Cache is expired before the connection closes and also on failure.
                CacheExpiry.ExpireDeleteRelatedCache()
                newConnection?.CloseConn()
                newConnection.Dispose()

            End Try

            ' Errors arrive through Success and the Finalise details rather than as exceptions.
            Return newItem
        Finally
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
