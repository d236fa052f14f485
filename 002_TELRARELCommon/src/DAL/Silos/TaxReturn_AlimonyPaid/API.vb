' Reads and saves a tax return's alimony-paid answer through two stored procedures, and caches
' read results in a list owned by each API instance. Get checks the user, drops expired cache
' entries, reuses the newest entry whose TaxReturnID matches, or else runs the read procedure,
' truncates the rows at the configured maximum and caches the table. The result goes back through
' ApplyLinq, so callers get a copy filtered by client permissions when a WebUID is given. Save
' checks user, role and row security, builds change text from old values read through Get, runs
' the save procedure, then expires related cache and records the change log.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos

Namespace DAL.Silos.TaxReturn_AlimonyPaid

    Public Class API

        ''' <summary>
        ''' Fixed at construction and used for every connection opened by Get and Save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' The cache belongs to this API instance, so all its callers share entries. Get adds an
        ''' entry only once its table is filled. The BlockingCollection allows the take-and-re-add
        ''' expiry sweep while other calls read the list.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_AlimonyPaid"
        ''' <summary>
        ''' Default property, readable as api(id). It is True only for exactly one matching
        ''' CacheItemID, so zero matches and duplicates both give False. IDs are the clock ticks
        ''' taken when Get built the entry.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' No argument check runs here. User-lookup and database failures come back through
        ''' Finalise on the returned item, and a successful result is an ApplyLinq copy rather than
        ''' the cached entry.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            ' Used as the result only when no cached entry matches. A cache hit replaces it.
            Dim cacheItemResult As New CacheItem(TaxReturnID)

            cacheItemResult.ProcName = "usp_GetTaxReturn_AlimonyPaid"
            cacheItemResult.RootName = "TaxReturn_AlimonyPaid"
            ' The display name is a fixed string here, not taken from an argument check.
            cacheItemResult.RootDisplayName = "TDO"
            Dim UserName As String = Nothing

            ' Activity is stamped before any check, so rejected calls also count.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' With row security on and no WebUID, Get returns an empty result finalised with
                ' its last flag set, and never reaches the cache or the database.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    cacheItemResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cacheItemResult
                ElseIf WebUID.HasValue Then
                    ' The user lookup only supplies the composite user name for Finalise. A failed
                    ' lookup returns its extended error message.
                    Dim res = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not res.Success Then
                        cacheItemResult.Finalise(UserName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return cacheItemResult
                    Else
                        ' When no WebUID is given, UserName stays Nothing throughout.
                        UserName = res.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If

                ' Expire all timed out Cache Items - including not just this one 
                For n = 1 To CacheItemList.Count
                    ' The loop runs as many times as there were entries when it started. Each
                    ' taken entry is put back at the end of the underlying queue only if its
                    ' ExpiryDateTime is still in the future, so expired entries for any
                    ' TaxReturnID are dropped. A TryTake that finds the list emptied by another
                    ' thread simply skips that turn.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Get latest unexpired cache item for this screen, parent ID and parent ID value
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' Entries are checked latest-expiry first, and the first exact TaxReturnID
                    ' match is reused. Both branches test the same condition, so IsMaxRows does
                    ' not influence which entry is picked.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            cacheItemResult = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            cacheItemResult = item
                            Exit For
                        End If
                    End If
                Next

                With cacheItemResult
                    ' A Nothing MasterData marks the freshly built item, because every entry Get
                    ' adds already has its table. A cache hit skips the database block entirely.
                    If .MasterData Is Nothing Then

                        'If there is no un-expired cache item then ...

                        'Build the new cache item
                        .CacheItemID = Date.Now.Ticks
                        ' Timeout, expiry minutes and row limit are keyed by the read procedure's
                        ' entry in the DBProcData enum.
                        .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturn_AlimonyPaid)
                        .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturn_AlimonyPaid)

                        'Go invoke the db data proc ...
                        .MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturn_AlimonyPaid)
                        ' The connection, command, adapter and table are created only on a cache
                        ' miss, so a cache hit opens no connection.
                        Dim dAl As New Connection 'This used for sql data access
                        Dim sqlCmd As SqlClient.SqlCommand 'This used for sql data access
                        Dim sqlDa As New SqlClient.SqlDataAdapter 'This used to fill the datatable
                        Dim dt As New DataTable 'This is the datatable used to receive sp result
                        ' Start ticks are taken before connecting, so the time Finalise records
                        ' includes opening the connection.
                        Dim dtStart As Long = DateTime.Now.Ticks

                        ' Records the parameters on the item. The command gets its own fresh list
                        ' below, because SQLParameters builds new SqlParameter objects each time
                        ' it is read.
                        .Parameters = .SQLParameters

                        Try
                            ' The hourglass is shown only for a real database read. The outer
                            ' Finally always hides it.
                            RENNONOR.ShowDALHourGlass?.Invoke()

                            ' A failed open is raised with the connection error and finalised by
                            ' the general catch.
                            If Not dAl.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                                Throw New Exception(dAl.ConnectionError)
                            End If

                            sqlCmd = New SqlClient.SqlCommand() With
                    {.Connection = dAl.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItemResult.QueryTimeout, .CommandText = cacheItemResult.ProcName}
                            sqlCmd.Parameters.AddRange(.SQLParameters.ToArray)

                            sqlDa.SelectCommand = sqlCmd

                            ' Loading is wrapped in BeginLoadData and EndLoadData, which suspend
                            ' notifications, index maintenance and constraints during Fill.
                            dt.BeginLoadData()
                            sqlDa.Fill(dt)
                            dt.EndLoadData()

                            ' A count strictly above MaxRows marks the item and keeps only the
                            ' first MaxRows rows. Example: MaxRows 200 and 201 rows keeps 200 with
                            ' IsMaxRows True, while exactly 200 rows stays unflagged.
                            If (dt.Rows.Count > .MaxRows) Then
                                .IsMaxRows = True
                                dt = dt.AsEnumerable().Take(.MaxRows).CopyToDataTable()
                            End If
                            .MasterData = dt

                            ' Only a filled table reaches this point, so failed reads are never
                            ' cached.
                            CacheItemList.Add(cacheItemResult)

                            cacheItemResult.Finalise(UserName, dtStart, Nothing, Nothing, Nothing, False)

                        Catch ex As SqlClient.SqlException
                            ' SqlException goes to its own Finalise slot, apart from other
                            ' exceptions.
                            cacheItemResult.Finalise(UserName, dtStart, Nothing, Nothing, ex, False)
                        Catch ex As Exception
                            cacheItemResult.Finalise(UserName, dtStart, Nothing, ex, Nothing, False)
                        Finally
                            ' Connection and adapter are released on success and failure alike.
                            dAl?.CloseConn()
                            dAl.Dispose()
                            sqlDa.Dispose()
                        End Try

                        ' A failed read is returned as is, without filtering and without being
                        ' cached.
                        If Not cacheItemResult.Success Then Return cacheItemResult

                    End If
                End With


                If cacheItemResult.IsMaxRows Then
                    ' Fires for any truncated result, whether it was just read or came from cache.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemResult)
                End If

                ' The caller receives a copy, filtered by client when a WebUID is present, so the
                ' cached table is not exposed.
                Return cacheItemResult.ApplyLinq(WebUID)
            Finally
                ' Runs on every exit from Get, including the early security returns.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Errors come back as a finalised ProcResult instead of exceptions. ReturnValue holds the
        ''' ID the procedure writes back.
        ''' </summary>
        Public Function Save(ByVal TaxReturnID As Integer?, ByVal AlimonyPaidYNAnswerID As Integer?, ByVal WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

            Dim procResult As ProcResult
            Dim UserName As String = Nothing
            Dim params As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
            ' True whenever a TaxReturnID is passed. It decides whether old values are loaded and
            ' which change type (2 or 1) is logged.
            Dim IsInsert As Boolean = TaxReturnID.HasValue
            ' The global default, which the user's own setting replaces when a WebUID is present.
            Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Declared InputOutput so the procedure can return the saved TaxReturnID through
                ' it.
                params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, System.Data.ParameterDirection.InputOutput, TaxReturnID))
                params.Add(ParameterHelper.CreateParameter("AlimonyPaidYNAnswerID", SqlDbType.Int, System.Data.ParameterDirection.Input, AlimonyPaidYNAnswerID))
                params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, System.Data.ParameterDirection.Input, WebUID))

                ' The result shares the params list with the command, so the returned ID also
                ' shows in procResult.Parameters.
                procResult = New ProcResult With {.ProcName = "usp_SaveTaxReturn_AlimonyPaid", .RootName = "TaxReturn_AlimonyPaid",
                .Parameters = params, .ProcType = Enums.ProcType.SAVE}

                ' With row security on and no WebUID, nothing is saved, and the result is
                ' finalised with its last flag set.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return procResult
                ElseIf WebUID.HasValue Then
                    Dim UserRoleID As Integer
                    Dim res = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not res.Success Then
                        procResult.Finalise(UserName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    Else
                        UserName = res.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                        ' The user's change-log flag and role come from the same first row as the
                        ' user name.
                        HasChangeLog = res.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                        UserRoleID = res.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID)
                    End If

                    ' If the role check returns no rows, the role lacks full access and the save
                    ' stops with a message.
                    res = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, UserRoleID)
                    If Not res.Success Then
                        procResult.Finalise(UserName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    ElseIf GeneralHelpers.IsEmpty(res.Data) Then
                        procResult.Finalise(UserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If

                    ' The row security check for ClientID must return rows, or the save is refused
                    ' before anything is written.
                    res = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not res.Success Then
                        procResult.Finalise(UserName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    ElseIf GeneralHelpers.IsEmpty(res.Data) Then
                        procResult.Finalise(UserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If
                End If

                ' Shown only after the permission checks pass. The outer Finally hides it
                ' regardless.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Collects field differences, and its HasChanges and ChangeText decide whether and
                ' what the change log records.
                Dim ch As New ChangeLogHelper(IsInsert, False, False)

                'first get the existing data to compare
                Dim TaxReturn_AlimonyPaidData As CacheItem = Nothing
                ' ExistingClientID and ExistingClientName are never assigned in this method, so
                ' ChangeLog.Save receives Nothing for both.
                Dim ExistingClientID As Integer? = Nothing
                Dim ExistingClientName As String = Nothing
                Dim ExistingTaxReturnID As Integer? = Nothing
                Dim ExistingAlimonyPaidYNAnswerID As Integer? = Nothing
                If HasChangeLog Then
                    ' Old values are read only with change logging on and an ID supplied.
                    ' Otherwise each Compare sees Nothing as the old value.
                    If IsInsert Then
                        ' Reads through the data layer's instance of this API, so the old row may
                        ' be served from cache and is filtered by WebUID. A failed read aborts the
                        ' save.
                        TaxReturn_AlimonyPaidData = RENNONOR.DataLayer.TaxReturn_AlimonyPaid.Get(TaxReturnID, WebUID)
                        If Not TaxReturn_AlimonyPaidData.Success Then
                            procResult.Finalise(Nothing, Nothing, TaxReturn_AlimonyPaidData.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procResult
                        ElseIf GeneralHelpers.IsNotEmpty(TaxReturn_AlimonyPaidData.Data) Then
                            ExistingTaxReturnID = TaxReturn_AlimonyPaidData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            ExistingAlimonyPaidYNAnswerID = TaxReturn_AlimonyPaidData.Data.Rows(0).Field(Of Integer?)(Fields.ALIMONYPAIDYNANSWERID)
                        End If
                    End If
                    ' The supplied and stored TaxReturnIDs are compared without display names.
                    ch.Compare(Of Integer?)("TaxReturnID", TaxReturnID, ExistingTaxReturnID, Nothing, Nothing, False)
                    ' Display names are looked up only for non-Nothing answer IDs. The ?. operator
                    ' turns a Nothing row from SafeRows into a Nothing name.
                    ch.Compare(Of Integer?)("Alimony paid?", AlimonyPaidYNAnswerID, ExistingAlimonyPaidYNAnswerID,
                        If(AlimonyPaidYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, AlimonyPaidYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        If(ExistingAlimonyPaidYNAnswerID.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.YNAnswer.Get(False, ExistingAlimonyPaidYNAnswerID, False, WebUID).Data, 0)?.Field(Of String)(YNAnswer.Fields.YNANSWERNAME), Nothing),
                        False)
                End If

                'Get an instance of the DA layer
                Dim dAl As New Connection

                Dim dtStart As Long
                dtStart = DateTime.Now.Ticks

                'Make sure the connection was established and invoke the save procedure
                Try
                    ' A connection failure becomes an exception and is finalised by the general
                    ' catch, while the Finally still runs its cache and cleanup steps.
                    If Not dAl.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dAl.ConnectionError)
                    End If

                    'Create the Sql command
                    Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand() With {.Connection = dAl.Conn, .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturn_AlimonyPaid), .CommandText = procResult.ProcName}
                    ' Attaches the same parameter objects built above, including the InputOutput
                    ' TaxReturnID.
                    cmd.Parameters.AddRange(params.ToArray)

                    'Execute the proc which is expected to return a write
                    cmd.ExecuteNonQuery()

                    'Check the ID was actually returned
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    End If
                    ' DBNull has already been rejected above, so the cast sees an actual value,
                    ' stored as a nullable integer.
                    procResult.ReturnValue = CType(cmd.Parameters("@TaxReturnID").Value, Integer?)

                    ' Outside web mode, a cache expiry record is saved under the save procedure's
                    ' key.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturn_AlimonyPaid)

                    ' Success is set only after a returned ID, and the change-log block below
                    ' depends on it.
                    procResult.Finalise(UserName, dtStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    procResult.Finalise(UserName, dtStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ' Catches every non-SQL failure, including a failed connection and a missing
                    ' returned ID.
                    procResult.Finalise(UserName, dtStart, Nothing, ex, Nothing, False)
                Finally
                    'Expire cache on save
                    CacheExpiry.ExpireSaveRelatedCache()
                    'Add change log
                    If HasChangeLog AndAlso procResult.Success AndAlso ch.HasChanges Then
                        ' Runs only after a successful save with changes. The saved row is read
                        ' back by its returned ID for the change-log display name.
                        Dim newData = RENNONOR.DataLayer.TaxReturn_AlimonyPaid.Get(procResult.ReturnValue, WebUID)
                        ' SafeRows with ?. yields a Nothing name when no row comes back, instead
                        ' of failing on a missing row.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsInsert, 2, 1), ch.ChangeText, procResult.ReturnValue, GeneralHelpers.SafeRows(newData.Data, 0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), ExistingClientID, ExistingClientName, Enums.DBChangeLogKey.TaxReturn_AlimonyPaid, WebUID, Nothing, Nothing)
                    End If
                    ' The connection is closed and disposed after the change log is written,
                    ' whether the save succeeded or not.
                    dAl?.CloseConn()
                    dAl.Dispose()
                End Try
                ' Failed saves return normally too, so callers must check Success.
                Return procResult
            Finally
                ' Hides the hourglass on every exit, including the security returns made before it
                ' was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
