' Reads, saves and deletes TaxAdvanceChildTaxCredit rows through stored procedures, and keeps an
' in-memory cache of read results for each instance. Get first drops expired entries from
' CacheItemList and then reuses the newest cached entry whose ID matches. On a miss it runs the
' read procedure, caps the rows, caches the result and returns it through ApplyLinq. Save and
' Delete share one gate: when a WebUID is given, the user is resolved, and both role security and
' row security must return data before the procedure runs. Both can write a change-log entry built
' from rows read through the data layer, and both expire related caches whether the procedure
' succeeds or fails.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxAdvanceChildTaxCredit
''' <summary>
''' Each instance has its own CacheItemList, so two instances built with the same credentials do not
''' share cached reads.
''' </summary>
Public Class API

    ''' <summary>
    ''' Server, database, user name and password are passed to OpenConn on every Get miss, Save and
    ''' Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' BlockingCollection defaults to a ConcurrentQueue, so TryTake removes the oldest-added item;
    ''' Get relies on this first-in, first-out order to walk and prune the list.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxAdvanceChildTaxCredit"

    ''' <summary>
    ''' Returns True only when exactly one cached item has this ID, so both zero matches and
    ''' duplicate matches give False.
    ''' </summary>
    ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' The ID is both the cache lookup key and, through the CacheItem constructor, the source of
    ''' the procedure parameters; WebUID drives the security gate and is passed to ApplyLinq.
    ''' </summary>
    Public Function [Get](
    Optional ByVal TaxAdvanceChildTaxCreditID As Nullable(Of Integer) = Nothing,
    Optional ByVal WebUID As Nullable(Of Integer) = Nothing
    ) As CacheItem

        ' This new item is kept unless a cached match replaces it; a MasterData of Nothing later
        ' marks a cache miss.
        Dim cachei As New CacheItem(TaxAdvanceChildTaxCreditID)
        cachei.ProcName = "usp_GetTaxAdvanceChildTaxCredit"
        cachei.RootName = "TaxAdvanceChildTaxCredit"
        cachei.RootDisplayName = "TaxAdvanceChildTaxCredit"

        Dim silentUser As String = Nothing

        ' Set before any check, so calls that are refused or fail still count as activity.
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' With row security on, a call with no WebUID is finalised with its last flag True and
            ' returned without touching the cache or the database.
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                cachei.Finalise(silentUser, Nothing, Nothing, Nothing, Nothing, True)
                GoTo Quit
            End If

            If WebUID IsNot Nothing Then
                ' A failed user lookup copies its extended error message into the result and
                ' stops; on success, COMPOSITEUSERNAME from row 0 becomes the user name passed to
                ' every Finalise.
                Dim userCachei As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If userCachei.Success = False Then
                    cachei.Finalise(silentUser, Nothing, userCachei.ExtendedErrorMessage, Nothing, Nothing, False)
                    GoTo Quit
                End If
                silentUser = userCachei.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Count is read once, and each pass takes one item from the front and re-adds it only
            ' if its expiry is still in the future. For example, with three items and the middle
            ' one expired, three passes leave two items in their original relative order.
            For n = 1 To Me.CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
            Next

            ' The list is ordered by expiry, newest first, so the loop below picks the most
            ' recently refreshed matching entry.
            Dim cacheItems As List(Of CacheItem) = Me.CacheItemList _
                .OrderByDescending(Function(item) item.ExpiryDateTime) _
                .ToList

            ' The loop stops at the first match, and an entry that was truncated to the row cap is
            ' reused just like a complete one.
            For Each item In cacheItems
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxAdvanceChildTaxCreditID, TaxAdvanceChildTaxCreditID) Then
                        cachei = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.TaxAdvanceChildTaxCreditID, TaxAdvanceChildTaxCreditID) Then
                        cachei = item
                        Exit For
                    End If
                End If
            Next

            If cachei.MasterData Is Nothing Then


                ' Clock ticks serve as the new entry's ID, so each miss stores the entry under a
                ' fresh key.
                cachei.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row cap are each looked up by procedure from the
                ' data layer before the query runs.
                cachei.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxAdvanceChildTaxCredit)
                cachei.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxAdvanceChildTaxCredit)
                cachei.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxAdvanceChildTaxCredit)


                Dim conn = New Connection
                Dim cmd As SqlCommand
                Dim da = New SqlDataAdapter
                Dim dt = New DataTable

                Dim processedDate As Long = Date.Now.Ticks

                ' Parameters records the same parameter list that is added to the command below.
                cachei.Parameters = cachei.SQLParameters

                Try
                    ' The hourglass is shown only on the database path, but the outer Finally
                    ' hides it on every exit.
                    RENNONOR.ShowDALHourGlass?.Invoke
                    ' A failed open is turned into an exception carrying ConnectionError, so it is
                    ' finalised through the general-exception catch.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = cachei.QueryTimeout,
                    .CommandText = cachei.ProcName
                 }
                    cmd.Parameters.AddRange(cachei.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                    ' constraints while Fill loads rows, and check constraints again at the end.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    Dim rowCount As Integer = dt.Rows.Count

                    ' MaxRows is nullable: when it is Nothing the comparison yields Nothing, the
                    ' If treats that as False, and nothing is capped. With MaxRows 500 and 650
                    ' rows returned, IsMaxRows becomes True and the first 500 rows are copied into
                    ' a new table.
                    If rowCount > cachei.MaxRows Then
                        cachei.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cachei.MaxRows.Value).CopyToDataTable()
                    End If

                    cachei.MasterData = dt
                    ' The item is cached only after Fill succeeds, so a failed query leaves
                    ' nothing in the cache to be reused.
                    Me.CacheItemList.Add(cachei)

                    cachei.Finalise(silentUser, processedDate, Nothing, Nothing, Nothing, False)

                Catch ex1 As SqlException
                    ' SQL errors and other exceptions go into different argument slots of
                    ' Finalise, so the caller can tell them apart.
                    cachei.Finalise(silentUser, processedDate, Nothing, Nothing, ex1, False)
                Catch ex2 As Exception
                    cachei.Finalise(silentUser, processedDate, Nothing, ex2, Nothing, False)
                Finally
                    ' The connection and the adapter are released whether the query succeeds or
                    ' throws.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed fetch returns the unsuccessful item directly and skips the row-cap
                ' handler and ApplyLinq.
                If cachei.Success = False Then GoTo Quit

            End If

            ' IsMaxRows stays on the cached item, so this handler also fires on later cache hits
            ' for a truncated result.
            If cachei.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(cachei)
            End If

            ' The caller gets the result of ApplyLinq with the WebUID, not the cached item itself.
            Return cachei.ApplyLinq(WebUID)

        Finally
            ' GoTo Quit leaves this Try, so the hourglass is also hidden on every early exit.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

Quit:
        Return cachei

    End Function

    ''' <summary>
    ''' A Nothing ID means insert and any other ID means update; ClientID is used only for the
    ''' row-security check and is not sent to the procedure.
    ''' </summary>
    Public Function Save(
    ByVal TaxAdvanceChildTaxCreditID As Nullable(Of Integer),
    ByVal TaxReturnID As Nullable(Of Integer),
    ByVal CreditAmt As Nullable(Of Decimal),
    ByVal CreditDate As Nullable(Of Date),
    ByVal WebUID As Nullable(Of Integer),
    Optional ByVal ClientID As Nullable(Of Integer) = Nothing
    ) As ProcResult


        Dim parameterList As New List(Of SqlParameter)
        Dim silentUser As String = Nothing

        Dim isUpdate As Boolean = TaxAdvanceChildTaxCreditID IsNot Nothing
        ' This global setting is only a default, and the user's own HASCHANGELOG replaces it once
        ' a WebUID is resolved.
        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' InputOutput lets the procedure write back the saved row's ID, which is how an insert
            ' reports the new key.
            parameterList.Add(ParameterHelper.CreateParameter("TaxAdvanceChildTaxCreditID", SqlDbType.Int, ParameterDirection.InputOutput, TaxAdvanceChildTaxCreditID))
            parameterList.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
            parameterList.Add(ParameterHelper.CreateParameter("CreditAmt", SqlDbType.Decimal, ParameterDirection.Input, CreditAmt))
            parameterList.Add(ParameterHelper.CreateParameter("CreditDate", SqlDbType.Date, ParameterDirection.Input, CreditDate))
            parameterList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim procResult As New ProcResult With {
            .ProcName = "usp_SaveTaxAdvanceChildTaxCredit",
            .RootName = "TaxAdvanceChildTaxCredit",
            .Parameters = parameterList,
            .ProcType = Constants.Enums.ProcType.SAVE
         }

            ' This is the same gate as in Get: with row security on, an anonymous save is
            ' finalised with its last flag set and nothing runs.
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                GoTo Quit
            End If

            If WebUID IsNot Nothing Then
                Dim userCachei As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If userCachei.Success = False Then
                    procResult.Finalise(silentUser, Nothing, userCachei.ExtendedErrorMessage, Nothing, Nothing, False)
                    GoTo Quit
                End If
                silentUser = userCachei.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                hasChangeLog = userCachei.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                ' The role check returns rows only when the user's role has access, so empty data
                ' means the save is refused.
                userCachei = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userCachei.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                If userCachei.Success = False Then
                    procResult.Finalise(silentUser, Nothing, userCachei.ExtendedErrorMessage, Nothing, Nothing, False)
                    GoTo Quit
                End If

                If GeneralHelpers.IsEmpty(userCachei.Data) Then
                    procResult.Finalise(silentUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    GoTo Quit
                End If

                ' Row security is checked against ClientID for this user, and empty data refuses
                ' the save.
                userCachei = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If userCachei.Success = False Then
                    procResult.Finalise(silentUser, Nothing, userCachei.ExtendedErrorMessage, Nothing, Nothing, False)
                    GoTo Quit
                End If

                If GeneralHelpers.IsEmpty(userCachei.Data) Then
                    procResult.Finalise(silentUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    GoTo Quit
                End If

            End If

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' The update flag tells the helper whether this change is an update or an insert.
            Dim changeLogHelper As New ChangeLogHelper(isUpdate, False, False)
            Dim originalData As CacheItem = Nothing
            Dim o_TaxAdvanceChildTaxCreditID As Nullable(Of Integer) = Nothing
            Dim o_TaxReturnID As Nullable(Of Integer) = Nothing
            Dim o_CreditAmt As Nullable(Of Decimal) = Nothing
            Dim o_CreditDate As Nullable(Of Date) = Nothing
            If hasChangeLog Then

                '<TableUpdateOriginalData>
                If isUpdate Then
                    ' The current row is read before the save so the comparison uses the values as
                    ' they were before the change.
                    originalData = RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.Get(TaxAdvanceChildTaxCreditID, WebUID)
                    If originalData.Success = False Then
                        procResult.Finalise(Nothing, Nothing, originalData.ExtendedErrorMessage, Nothing, Nothing, False)
                        GoTo Quit
                    End If

                    ' If the read returns no row, the original values stay Nothing and every new
                    ' value is compared against Nothing, just as on an insert.
                    If GeneralHelpers.IsNotEmpty(originalData.Data) Then
                        o_TaxAdvanceChildTaxCreditID = originalData.Data.Rows(0).Field(Of Nullable(Of Integer))(Fields.TAXADVANCECHILDTAXCREDITID)
                        o_TaxReturnID = originalData.Data.Rows(0).Field(Of Nullable(Of Integer))(Fields.TAXRETURNID)
                        o_CreditAmt = originalData.Data.Rows(0).Field(Of Nullable(Of Decimal))(Fields.CREDITAMT)
                        o_CreditDate = originalData.Data.Rows(0).Field(Of Nullable(Of Date))(Fields.CREDITDATE)
                    End If

                End If

                ' The first argument is the label written into the change text, so labels such as
                ' "Amount Received (USD)" differ from the column names.
                changeLogHelper.Compare(Of Nullable(Of Integer))("TaxAdvanceChildTaxCreditID", TaxAdvanceChildTaxCreditID, o_TaxAdvanceChildTaxCreditID, Nothing, Nothing, False)
                changeLogHelper.Compare(Of Nullable(Of Integer))("TaxReturnID", TaxReturnID, o_TaxReturnID, Nothing, Nothing, False)
                changeLogHelper.Compare(Of Nullable(Of Decimal))("Amount Received (USD)", CreditAmt, o_CreditAmt, Nothing, Nothing, False)
                changeLogHelper.Compare(Of Nullable(Of Date))("Date Received", CreditDate, o_CreditDate, Nothing, Nothing, True)

            End If
            '</TableUpdateOriginalData>


            Dim conn = New Connection
            Dim processedDate As Long = Date.Now.Ticks
            Try
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(conn.ConnectionError)
                End If

                Dim cmd As New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxAdvanceChildTaxCredit),
                        .CommandText = procResult.ProcName
                     }
                cmd.Parameters.AddRange(parameterList.ToArray)
                cmd.ExecuteNonQuery()

                ' A DBNull output means the procedure produced no ID; throwing routes it to the
                ' general-exception catch, so the result is a failure.
                If cmd.Parameters("@TaxAdvanceChildTaxCreditID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TaxAdvanceChildTaxCreditID")
                End If

                procResult.ReturnValue = DirectCast(cmd.Parameters("@TaxAdvanceChildTaxCreditID").Value, Nullable(Of Integer))

                ' The web cache expiry is recorded only when not running as web.
                If RENNONOR.IsWeb = False Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxAdvanceChildTaxCredit)
                End If

                procResult.Finalise(silentUser, processedDate, Nothing, Nothing, Nothing, False)

            Catch ex1 As SqlException
                procResult.Finalise(silentUser, processedDate, Nothing, Nothing, ex1, False)
            Catch ex2 As Exception
                procResult.Finalise(silentUser, processedDate, Nothing, ex2, Nothing, False)
            Finally

                ' Related caches are expired whether the save succeeded or failed, and before the
                ' change-log read below.
                CacheExpiry.ExpireSaveRelatedCache()

                ' A change-log entry is written only for a successful save that actually changed
                ' at least one compared value.
                If hasChangeLog = True AndAlso procResult.Success AndAlso changeLogHelper.HasChanges Then
                    ' The saved row is read back by the returned ID to get its full name and tax
                    ' return, and the tax return's full name is then looked up separately.
                    Dim newData As CacheItem = RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.Get(procResult.ReturnValue, WebUID)
                    Dim newTaxReturnID As Nullable(Of Integer) = GeneralHelpers.SafeRows(newData.Data, 0)?.Field(Of Nullable(Of Integer))(Fields.TAXRETURNID)
                    Dim newTaxReturnID_Text As String = Nothing
                    If newTaxReturnID IsNot Nothing Then
                        newTaxReturnID_Text = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(newTaxReturnID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If
                    ' The entry type passed is 2 for an update and 1 for an insert.
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), changeLogHelper.ChangeText, procResult.ReturnValue, GeneralHelpers.SafeRows(newData.Data, 0)?.Field(Of String)(Fields.TAXADVANCECHILDTAXCREDITFULLNAME), newTaxReturnID, newTaxReturnID_Text, Constants.Enums.DBChangeLogKey.TaxAdvanceChildTaxCredit, WebUID, Nothing, Nothing)
                End If

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

Quit:
            Return procResult

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Takes the same security path as Save; ClientID again only feeds the row-security check.
    ''' </summary>
    Public Function Delete(
    ByVal TaxAdvanceChildTaxCreditID As Nullable(Of Integer),
    Optional ByVal WebUID As Nullable(Of Integer) = Nothing,
    Optional ByVal ClientID As Nullable(Of Integer) = Nothing
    ) As ProcResult


        Dim parameterList As New List(Of SqlParameter)
        Dim silentUser As String = Nothing

        Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' The ID is input only, because the delete has nothing to return.
            parameterList.Add(ParameterHelper.CreateParameter("TaxAdvanceChildTaxCreditID", SqlDbType.Int, ParameterDirection.Input, TaxAdvanceChildTaxCreditID))
            parameterList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim procResult As New ProcResult With {
            .ProcName = "usp_DeleteTaxAdvanceChildTaxCredit",
            .RootName = "TaxAdvanceChildTaxCredit",
            .Parameters = parameterList,
            .ProcType = Constants.Enums.ProcType.DELETE
         }

            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                GoTo Quit
            End If

            If WebUID IsNot Nothing Then
                Dim userCachei As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If userCachei.Success = False Then
                    procResult.Finalise(silentUser, Nothing, userCachei.ExtendedErrorMessage, Nothing, Nothing, False)
                    GoTo Quit
                End If
                silentUser = userCachei.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                hasChangeLog = userCachei.Data.Rows(0).Field(Of Boolean)(Silos.DBUser_DALSecurity.Fields.HASCHANGELOG)

                userCachei = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userCachei.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
                If userCachei.Success = False Then
                    procResult.Finalise(silentUser, Nothing, userCachei.ExtendedErrorMessage, Nothing, Nothing, False)
                    GoTo Quit
                End If

                If GeneralHelpers.IsEmpty(userCachei.Data) Then
                    procResult.Finalise(silentUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                    GoTo Quit
                End If

                userCachei = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If userCachei.Success = False Then
                    procResult.Finalise(silentUser, Nothing, userCachei.ExtendedErrorMessage, Nothing, Nothing, False)
                    GoTo Quit
                End If

                If GeneralHelpers.IsEmpty(userCachei.Data) Then
                    procResult.Finalise(silentUser, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                    GoTo Quit
                End If

            End If

            RENNONOR.ShowDALHourGlass?.Invoke()

            ' The helper's flags are set for a delete here, unlike the insert or update flags in
            ' Save.
            Dim changeLogHelper As New ChangeLogHelper(False, True, False)
            Dim originalData As CacheItem = Nothing
            Dim o_TaxAdvanceChildTaxCreditID As Nullable(Of Integer) = Nothing
            Dim o_TaxReturnID As Nullable(Of Integer) = Nothing
            Dim o_TaxReturnId_Text As String = Nothing
            Dim o_CreditAmt As Nullable(Of Decimal) = Nothing
            Dim o_CreditDate As Nullable(Of Date) = Nothing
            If hasChangeLog Then

                ' The row is read before the delete because it cannot be read once the procedure
                ' has removed it.
                originalData = RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.Get(TaxAdvanceChildTaxCreditID, WebUID)
                If originalData.Success = False Then
                    procResult.Finalise(Nothing, Nothing, originalData.ExtendedErrorMessage, Nothing, Nothing, False)
                    GoTo Quit
                End If

                ' SafeRows with null propagation leaves the tax return ID Nothing when no row
                ' comes back, which skips the name lookup.
                o_TaxReturnID = GeneralHelpers.SafeRows(originalData.Data, 0)?.Field(Of Nullable(Of Integer))(Fields.TAXRETURNID)
                If o_TaxReturnID IsNot Nothing Then
                    o_TaxReturnId_Text = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(o_TaxReturnID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                End If

                If GeneralHelpers.IsNotEmpty(originalData.Data) Then
                    o_TaxAdvanceChildTaxCreditID = originalData.Data.Rows(0).Field(Of Nullable(Of Integer))(Fields.TAXADVANCECHILDTAXCREDITID)
                    o_TaxReturnID = originalData.Data.Rows(0).Field(Of Nullable(Of Integer))(Fields.TAXRETURNID)
                    o_CreditAmt = originalData.Data.Rows(0).Field(Of Nullable(Of Decimal))(Fields.CREDITAMT)
                    o_CreditDate = originalData.Data.Rows(0).Field(Of Nullable(Of Date))(Fields.CREDITDATE)
                    ' Each field is compared with a new value of Nothing against its old value, so
                    ' the change text records what was removed.
                    changeLogHelper.Compare(Of Nullable(Of Integer))("TaxAdvanceChildTaxCreditID", Nothing, o_TaxAdvanceChildTaxCreditID, Nothing, Nothing, False)
                    changeLogHelper.Compare(Of Nullable(Of Integer))("TaxReturnID", Nothing, o_TaxReturnID, Nothing, Nothing, False)
                    changeLogHelper.Compare(Of Nullable(Of Decimal))("Amount Received (USD)", Nothing, o_CreditAmt, Nothing, Nothing, False)
                    changeLogHelper.Compare(Of Nullable(Of Date))("Date Received", Nothing, o_CreditDate, Nothing, Nothing, True)
                End If

            End If

            Dim conn = New Connection
            Dim processedDate As Long = Date.Now.Ticks
            Try
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(conn.ConnectionError)
                End If

                Dim cmd As New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxAdvanceChildTaxCredit),
                        .CommandText = procResult.ProcName
                     }
                cmd.Parameters.AddRange(parameterList.ToArray)
                cmd.ExecuteNonQuery()

                If RENNONOR.IsWeb = False Then
                    RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxAdvanceChildTaxCredit)
                End If

                ' The change log is saved only when a row was found before the delete; AndAlso
                ' stops originalData, which is Nothing when logging is off, from being read. An
                ' exception thrown here lands in the catches below, so the result reports failure
                ' even though the delete procedure already ran.
                If hasChangeLog AndAlso GeneralHelpers.IsNotEmpty(originalData.Data) Then
                    RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, changeLogHelper.ChangeText, o_TaxAdvanceChildTaxCreditID, originalData.Data.Rows(0).Field(Of String)(Silos.TaxAdvanceChildTaxCredit.Fields.TAXADVANCECHILDTAXCREDITFULLNAME), o_TaxReturnID, o_TaxReturnId_Text, Constants.Enums.DBChangeLogKey.TaxAdvanceChildTaxCredit, WebUID, Nothing, Nothing)
                End If

                procResult.Finalise(silentUser, processedDate, Nothing, Nothing, Nothing, False)

            Catch ex1 As SqlException
                procResult.Finalise(silentUser, processedDate, Nothing, Nothing, ex1, False)
            Catch ex2 As Exception
                procResult.Finalise(silentUser, processedDate, Nothing, ex2, Nothing, False)
            Finally

                ' Related caches are expired after every attempt, whether the delete succeeded or
                ' failed.
                CacheExpiry.ExpireDeleteRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

Quit:
            Return procResult

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
