' Reads and saves a tax return's advance child tax credit answer through two stored procedures,
' and keeps read results in an in-memory cache owned by each API instance. Get checks the
' arguments and the user, then removes expired entries from CacheItemList. It reuses the newest
' entry with a matching TaxReturnID; otherwise it runs the read procedure, trims the rows to the
' configured maximum and caches the result. Each successful Get returns a copy made by ApplyLinq,
' filtered by the user's client permissions when a WebUID is given. Save checks user, role and row
' permissions, builds change text from old and new values read through Get, runs the save
' procedure, then expires related cache and writes the change log.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos

Namespace DAL.Silos.TaxReturn_AdvanceChildTaxCredit

    Public Class API

        ''' <summary>
        ''' Set once in the constructor and used for every connection that Get and Save open.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Each API instance has its own list, so cached entries are shared by every caller of that
        ''' instance. Get adds an entry only after its MasterData has been filled. The
        ''' BlockingCollection lets the expiry sweep take entries out and put them back while other
        ''' calls enumerate the list.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_AdvanceChildTaxCredit"
        ''' <summary>
        ''' Default property, so it can be read as api(id). It is True only when exactly one cached
        ''' entry has that CacheItemID, so a missing ID and a duplicated ID both give False. Get
        ''' sets CacheItemID from the clock ticks at the moment an entry is built.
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
        ''' Database and user-lookup failures are reported through Finalise on the returned item. A
        ''' failed argument check is thrown instead. A successful result is always a fresh copy from
        ''' ApplyLinq, never the cached entry itself.
        ''' </summary>
        Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

            ' This new item keyed by TaxReturnID stays the result only when no cached entry
            ' matches. On a cache hit it is replaced by the cached one.
            Dim cacheItemResult As New CacheItem(TaxReturnID)
            Dim dtStart As Long
            ' A message string, not the exception type. If it is non-Nothing after the argument
            ' check, Get is aborted.
            Dim ArgumentException As String
            Dim dAl As New Connection 'This used for sql data access
            Dim sqlCmd As SqlClient.SqlCommand 'This used for sql data access
            Dim sqlDa As New SqlClient.SqlDataAdapter 'This used to fill the datatable
            Dim dt As New DataTable 'This is the datatable used to receive sp result
            Dim UserName As String = Nothing

            cacheItemResult.ProcName = "usp_GetTaxReturn_AdvanceChildTaxCredit"
            cacheItemResult.RootName = "TaxReturn_AdvanceChildTaxCredit"
            ' The helper's return value becomes the display name. If it leaves ArgumentException
            ' set, Get throws before touching the cache, the user lookup or the database, and the
            ' message goes in as the inner exception.
            cacheItemResult.RootDisplayName = CheckRequiredWebArguments(ArgumentException, TaxReturnID, WebUID)
            If Not ArgumentException Is Nothing Then
                Throw New Exception("Dal Argument Exception", New Exception(ArgumentException))
            End If

            ' Activity is stamped before any check, so even a call that later fails counts as
            ' activity.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' With row security on, a call without a WebUID gets an empty result finalised
                ' with its last flag set, and never reaches the cache or the database.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    cacheItemResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cacheItemResult
                ElseIf WebUID.HasValue Then
                    ' The user record supplies the composite user name that Finalise records. A
                    ' failed lookup returns its extended error message on the item.
                    Dim res = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not res.Success Then
                        cacheItemResult.Finalise(UserName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return cacheItemResult
                    Else
                        ' UserName stays Nothing when no WebUID is given, and Finalise then gets
                        ' Nothing.
                        UserName = res.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If

                ' Expire all timed out Cache Items - including not just this one 
                For n = 1 To CacheItemList.Count
                    ' The loop bound is the count read once at loop start, so each entry present
                    ' then is taken once. Unexpired entries are added back at the end of the
                    ' underlying queue; expired ones are dropped by not being re-added. The sweep
                    ' clears expired entries for every TaxReturnID, not just the requested one. If
                    ' another thread empties the list first, TryTake fails and that turn does
                    ' nothing.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Get latest unexpired cache item for this screen, parent ID and parent ID value
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' Entries are visited with the latest ExpiryDateTime first, and the first
                    ' exact TaxReturnID match wins. Both branches match on TaxReturnID alone, so
                    ' IsMaxRows does not change the choice. Example: two entries for ID 7 expiring
                    ' at 10:05 and 10:20 give the 10:20 entry.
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
                    ' MasterData is Nothing only on the freshly built item, because cached entries
                    ' are added after their table is set. A cache hit therefore skips the whole
                    ' database block.
                    If .MasterData Is Nothing Then

                        'If there is no un-expired cache item then ...

                        'Build the new cache item
                        .CacheItemID = Date.Now.Ticks
                        ' Timeout, expiry minutes and row limit are all looked up with the same
                        ' web cache field key for this data.
                        .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(DBWebCacheCMS.Fields.TAXRETURNID_ADVANCECHILDTAXCREDIT)
                        .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(DBWebCacheCMS.Fields.TAXRETURNID_ADVANCECHILDTAXCREDIT)

                        'Go invoke the db data proc ...
                        .MaxRows = RENNONOR.DataLayer.GetMaxRows(DBWebCacheCMS.Fields.TAXRETURNID_ADVANCECHILDTAXCREDIT)
                        ' Start ticks go to Finalise so it can time the call. A failure still
                        ' passes them.
                        dtStart = DateTime.Now.Ticks

                        ' Parameters keeps a record on the item. The command gets a second list,
                        ' because SQLParameters builds new SqlParameter objects on each read, and
                        ' one SqlParameter cannot belong to two commands' collections.
                        .Parameters = .SQLParameters

                        Try
                            ' The hourglass is shown only when the database is actually queried.
                            ' The outer Finally hides it on every exit.
                            RENNONOR.ShowDALHourGlass?.Invoke()

                            ' A failed open becomes an exception carrying the connection error,
                            ' and the general catch below finalises it.
                            If Not dAl.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                                Throw New Exception(dAl.ConnectionError)
                            End If

                            ' The command runs the procedure named on the item, with the timeout
                            ' read from configuration above.
                            sqlCmd = New SqlClient.SqlCommand() With
                    {.Connection = dAl.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItemResult.QueryTimeout, .CommandText = cacheItemResult.ProcName}
                            sqlCmd.Parameters.AddRange(.SQLParameters.ToArray)

                            sqlDa.SelectCommand = sqlCmd

                            ' BeginLoadData suspends notifications, index maintenance and
                            ' constraints while Fill loads the rows. EndLoadData turns them back
                            ' on.
                            dt.BeginLoadData()
                            sqlDa.Fill(dt)
                            dt.EndLoadData()

                            ' Only a count strictly above MaxRows is flagged. Example: MaxRows 500
                            ' and 512 rows gives IsMaxRows True and keeps the first 500; exactly
                            ' 500 rows is not flagged.
                            If (dt.Rows.Count > .MaxRows) Then
                                .IsMaxRows = True
                                ' With MaxRows of zero, Take yields no rows, and CopyToDataTable
                                ' then throws on the empty sequence; that error is finalised as a
                                ' failure.
                                dt = dt.AsEnumerable().Take(.MaxRows).CopyToDataTable()
                            End If
                            .MasterData = dt

                            ' Reached only after a successful fill, so failed reads are never
                            ' cached. The cached entry is the same object that is finalised and
                            ' later copied.
                            CacheItemList.Add(cacheItemResult)

                            cacheItemResult.Finalise(UserName, dtStart, Nothing, Nothing, Nothing, False)

                        Catch ex As SqlClient.SqlException
                            ' SQL Server errors go to Finalise in their own slot, separate from
                            ' other exceptions.
                            cacheItemResult.Finalise(UserName, dtStart, Nothing, Nothing, ex, False)
                        Catch ex As Exception
                            cacheItemResult.Finalise(UserName, dtStart, Nothing, ex, Nothing, False)
                        Finally
                            ' The connection and adapter are released whether the fill succeeded
                            ' or not.
                            dAl?.CloseConn()
                            dAl.Dispose()
                            sqlDa.Dispose()
                        End Try

                        ' A failed read returns the item itself, without the ApplyLinq copy and
                        ' without the max-rows callback.
                        If Not cacheItemResult.Success Then Return cacheItemResult

                    End If
                End With


                ' The callback fires both for freshly truncated results and for cached entries
                ' that were truncated earlier.
                If cacheItemResult.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemResult)
                End If

                ' ApplyLinq hands back a copy, so the caller can change the returned table without
                ' touching the cached MasterData.
                Return cacheItemResult.ApplyLinq(WebUID)
            Finally
                ' Runs on every exit, including the early returns before the hourglass was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Failures come back as a finalised ProcResult rather than an exception. On success,
        ''' ReturnValue holds the TaxReturnID written back by the procedure.
        ''' </summary>
        Public Function Save(ByVal TaxReturnID As Integer?, ByVal AdvanceChildTaxCreditYNAnswerID As Integer?, ByVal WebUID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

            Dim procResult As ProcResult
            Dim UserName As String = Nothing
            Dim params As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
            ' IsInsert is True whenever a TaxReturnID is supplied. It controls whether old values
            ' are loaded for the comparison, and which change type (2 or 1) goes to the change
            ' log.
            Dim IsInsert As Boolean = TaxReturnID.HasValue
            ' This is the global default. When a WebUID is given, the user's own setting replaces
            ' it.
            Dim HasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' InputOutput lets the procedure write the ID back into this parameter, where it
                ' is read after execution.
                params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, System.Data.ParameterDirection.InputOutput, TaxReturnID))
                params.Add(ParameterHelper.CreateParameter("AdvanceChildTaxCreditYNAnswerID", SqlDbType.Int, System.Data.ParameterDirection.Input, AdvanceChildTaxCreditYNAnswerID))
                params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, System.Data.ParameterDirection.Input, WebUID))

                ' The result holds the same parameter list the command executes, so the
                ' written-back ID is also visible through procResult.Parameters.
                procResult = New ProcResult With {.ProcName = "usp_SaveTaxReturn_AdvanceChildTaxCredit", .RootName = "TaxReturn_AdvanceChildTaxCredit",
                .Parameters = params, .ProcType = Enums.ProcType.SAVE}

                ' With row security on, a save without a WebUID ends here as an empty result with
                ' its last flag set, and nothing is written.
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
                        ' The user's own change-log flag replaces the global default for the rest
                        ' of this save.
                        HasChangeLog = res.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)
                        UserRoleID = res.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID)
                    End If

                    ' An empty role-check result means the user's role lacks full access to this
                    ' table key, and the save stops with a message.
                    res = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(MAXTABLEID_TaxReturn_AdvanceChildTaxCredit, UserRoleID)
                    If Not res.Success Then
                        procResult.Finalise(UserName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    ElseIf GeneralHelpers.IsEmpty(res.Data) Then
                        procResult.Finalise(UserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If

                    ' Row security is checked for the given ClientID. If no rows come back, the
                    ' save is refused before any write.
                    res = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID)
                    If Not res.Success Then
                        procResult.Finalise(UserName, Nothing, res.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return procResult
                    ElseIf GeneralHelpers.IsEmpty(res.Data) Then
                        procResult.Finalise(UserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return procResult
                    End If
                End If

                ' The hourglass appears only after all permission checks pass. The outer Finally
                ' hides it either way.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' The helper gathers differences through Compare, and its ChangeText and
                ' HasChanges decide what the change log records.
                Dim ch As New ChangeLogHelper(IsInsert)

                'first get the existing data to compare
                Dim TaxReturn_AdvanceChildTaxCreditData As CacheItem = Nothing
                Dim ExistingClientID As Integer?
                Dim ExistingAdvanceChildTaxCreditYNAnswerID As Integer?
                ' Old values are read only when change logging is on and an ID was supplied.
                ' Otherwise the Existing variables stay Nothing, and each Compare treats the new
                ' value against Nothing.
                If HasChangeLog Then
                    If IsInsert Then
                        ' This goes through the data layer's instance of this API, so the old row
                        ' may come from cache and is filtered by WebUID. If that read fails, the
                        ' save is abandoned before anything is written.
                        TaxReturn_AdvanceChildTaxCreditData = RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.Get(TaxReturnID, WebUID)
                        If Not TaxReturn_AdvanceChildTaxCreditData.Success Then
                            procResult.Finalise(Nothing, Nothing, TaxReturn_AdvanceChildTaxCreditData.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return procResult
                        ElseIf GeneralHelpers.IsNotEmpty(TaxReturn_AdvanceChildTaxCreditData.Data) Then
                            ' ExistingClientID takes the stored TAXRETURNID value here, and the
                            ' first Compare sets the supplied ID against it.
                            ExistingClientID = TaxReturn_AdvanceChildTaxCreditData.Data.Rows(0).Field(Of Integer?)(Fields.TAXRETURNID)
                            ExistingAdvanceChildTaxCreditYNAnswerID = TaxReturn_AdvanceChildTaxCreditData.Data.Rows(0).Field(Of Integer?)(Fields.ADVANCECHILDTAXCREDITYNANSWERID)
                        End If
                    End If
                    ch.Compare(Of Integer?)("TaxReturnID", TaxReturnID, ExistingClientID)
                    ' Both answer IDs are also passed as names from YNAnswer, so the change text
                    ' can show readable answers alongside the IDs.
                    ch.Compare(Of Integer?)("Advance child tax credit?", AdvanceChildTaxCreditYNAnswerID, ExistingAdvanceChildTaxCreditYNAnswerID, RENNONOR.DataLayer.YNAnswer.GetYNAnswerName(AdvanceChildTaxCreditYNAnswerID), RENNONOR.DataLayer.YNAnswer.GetYNAnswerName(ExistingAdvanceChildTaxCreditYNAnswerID))
                End If

                'Get an instance of the DA layer
                Dim dAl As New Connection

                Dim dtStart As Long
                dtStart = DateTime.Now.Ticks

                'Make sure the connection was established and invoke the save procedure
                Try
                    ' A connection failure becomes an exception and is finalised by the general
                    ' catch. The Finally below still expires cache and closes the connection.
                    If Not dAl.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dAl.ConnectionError)
                    End If

                    'Create the Sql command
                    Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand() With {.Connection = dAl.Conn, .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(DBWebCacheCMS.Fields.TAXRETURNID_ADVANCECHILDTAXCREDIT), .CommandText = procResult.ProcName}
                    ' The same parameter objects built above are attached, including the
                    ' InputOutput TaxReturnID.
                    cmd.Parameters.AddRange(params.ToArray)

                    'Execute the proc which is expected to return a write
                    cmd.ExecuteNonQuery()

                    'Check the ID was actually returned
                    If cmd.Parameters("@TaxReturnID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxReturnID")
                    End If
                    ' The procedure must write a non-null ID. A DBNull is turned into an exception
                    ' above, so this cast only sees a value.
                    procResult.ReturnValue = CType(cmd.Parameters("@TaxReturnID").Value, Integer)

                    ' The cache expiry record for this data is saved only when not running as web.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(DBWebCacheCMS.Fields.TAXRETURNID_ADVANCECHILDTAXCREDIT)

                    ' Success is set only after the procedure ran and returned an ID. The
                    ' change-log block in Finally relies on that.
                    procResult.Finalise(UserName, dtStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    procResult.Finalise(UserName, dtStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ' Any non-SQL failure, including a missing returned ID or a failed connection,
                    ' lands here.
                    procResult.Finalise(UserName, dtStart, Nothing, ex, Nothing, False)
                Finally
                    'Expire cache on save
                    CacheExpiry.ExpireSaveRelatedCache()
                    'Add change log
                    If HasChangeLog AndAlso procResult.Success AndAlso ch.HasChanges Then
                        ' Runs inside Finally, but only after a successful save that produced
                        ' changes. The saved row is read back with the returned ID to get its
                        ' display name.
                        Dim newData = RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.Get(procResult.ReturnValue, WebUID)
                        ' Logs the change text against the returned TaxReturnID, with the full
                        ' name taken from the first row of the re-read data.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(IsInsert, 2, 1), ch.ChangeText, procResult.ReturnValue, newData.Data.Rows(0)?.Field(Of String)(Fields.TAXRETURNFULLNAME), Nothing, Nothing, ChangeLogHelper.ChangeLogMAXTABLEID_TaxReturn_AdvanceChildTaxCredit, WebUID)
                    End If
                    ' The connection is closed and disposed after the change-log work, on success
                    ' and on failure.
                    dAl?.CloseConn()
                    dAl.Dispose()
                End Try
                ' A failed save still returns normally; callers have to check Success on the
                ' result.
                Return procResult
            Finally
                ' Hides the hourglass on every exit, including the permission failures that
                ' returned before it was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
