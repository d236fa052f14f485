' Reads, saves and deletes TaxGift rows through the usp_GetTaxGift, usp_SaveTaxGift and
' usp_DeleteTaxGift stored procedures, using the constructor's credentials for every connection.
' Get keeps fetched results in an in-memory list of CacheItem objects. It purges expired entries,
' reuses the matching entry with the latest expiry, and only queries the database when nothing
' matches. When change logging is on, Save and Delete read the current row through the TaxGift
' silo's Get before writing, compare old and new values in a ChangeLogHelper, and write a
' ChangeLog entry afterwards. Get, Save and Delete each stamp RENNONOR.LastActivityDateTime first
' and invoke HideDALHourGlass on every return, including the early ones.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxGift
    Public Class API

        ''' <summary>
        ''' Get, Save and Delete each pass the server, database, user name and password from these
        ''' credentials to Connection.OpenConn; the instance holds no open connection between calls.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Cache of query results shared by all Get calls on this instance. A BlockingCollection
        ''' created without an explicit store wraps a ConcurrentQueue, so items come out in the
        ''' order they were added; the expiry purge in Get relies on that to visit each entry once
        ''' per pass.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "TaxGift"

        ''' <summary>
        ''' True only when exactly one cached item carries this CacheItemID; no match and duplicate
        ''' IDs both give False.
        ''' </summary>
        Readonly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Stores the credentials only; nothing is opened or loaded until a method is called.
        ''' </summary>
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns TaxGift data for TaxGiftID, from a live cache entry when one matches and
        ''' otherwise from usp_GetTaxGift, then passes it through ApplyLinq with WebUID. Database
        ''' and connection errors are caught and recorded through Finalise rather than thrown, so
        ''' callers read Success and ExtendedErrorMessage on the returned CacheItem.
        ''' </summary>
        Public Function [Get](Optional TaxGiftID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
            ' Starts as a fresh item; a cache hit below replaces this reference, and the later
            ' MasterData Is Nothing test is what tells a hit from a miss.
            Dim cacheResult As New CacheItem(TaxGiftID)
            cacheResult.ProcName = "usp_GetTaxGift"
            cacheResult.RootName = "TaxGift"
            cacheResult.RootDisplayName = "TaxGift"

            Dim compositeUsername As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' With row security on, a call without a WebUID returns at once without touching
                ' the cache or the database; this is the only Finalise call in Get that passes
                ' True as the last argument, and Delete uses the same gate.
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    cacheResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return cacheResult
                End If

                If WebUID IsNot Nothing Then
                    ' Resolves WebUID to a user, and a failed lookup returns its
                    ' ExtendedErrorMessage on the result. The composite username read below is
                    ' passed to every later Finalise call in this method.
                    Dim userCache As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not userCache.Success Then
                        cacheResult.Finalise(compositeUsername, Nothing, userCache.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return cacheResult
                    End If

                    ' Expects a successful user lookup to hold at least one row; an empty table
                    ' would raise an exception that leaves Get through the outer Finally.
                    compositeUsername = userCache.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.CompositeUsername)
                End If

                'remove expired cache items
                For n = 1 To CacheItemList.Count
                    ' The For bound is read once when the loop starts, so each existing entry is
                    ' taken once even though survivors are re-added at the tail. For example, with
                    ' three entries of which one has expired, three takes happen and two entries
                    ' are added back in their original order.
                    Dim taken As CacheItem = Nothing
                    ' An entry survives only if its ExpiryDateTime is still in the future, so one
                    ' expiring exactly now is dropped. If TryTake finds the collection empty,
                    ' nothing is added back.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                'look for a matching cache item (take the latest that has not expired)
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' Entries are scanned latest ExpiryDateTime first, so among several matches
                    ' the one with the latest expiry wins. Truncated (IsMaxRows) and complete
                    ' entries are both accepted when GeneralHelpers.ExactMatch reports their
                    ' TaxGiftID matches.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.TaxGiftID, TaxGiftID) Then
                            ' Reusing the cached object means the IsMaxRows handler and ApplyLinq
                            ' below run on it exactly as on a fresh load.
                            cacheResult = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.TaxGiftID, TaxGiftID) Then
                            cacheResult = item
                            Exit For
                        End If
                    End If
                Next

                'get from database
                If cacheResult.MasterData Is Nothing Then
                    ' No cache hit, so the entry is prepared for a load. DateTime.Now.Ticks serves
                    ' as its CacheItemID, the key CacheExists looks up; timeout, cache lifetime
                    ' and row cap all come from the per-procedure settings for usp_GetTaxGift.
                    cacheResult.CacheItemID = DateTime.Now.Ticks
                    cacheResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxGift)
                    cacheResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxGift)
                    cacheResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxGift)

                    Dim sqlConn As New Connection
                    Dim sqlcmd As SqlCommand
                    Dim sdp As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim procStarted As Long = DateTime.Now.Ticks

                    cacheResult.Parameters = cacheResult.SQLParameters

                    Try
                        ' Shown only when the database is actually queried; the outer Finally
                        ' still hides it on cache hits, where it was never shown.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception carrying ConnectionError, so
                        ' it reaches the general Catch below and is recorded by Finalise like any
                        ' other failure.
                        If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(sqlConn.ConnectionError)
                        End If

                        sqlcmd = New SqlCommand()
                        With sqlcmd
                            .Connection = sqlConn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = cacheResult.QueryTimeout
                            .CommandText = cacheResult.ProcName
                            .Parameters.AddRange(cacheResult.SQLParameters.ToArray)
                        End With

                        sdp.SelectCommand = sqlcmd
                        ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                        ' constraints during Fill, then re-apply them once when loading ends.
                        dt.BeginLoadData()
                        sdp.Fill(dt)
                        dt.EndLoadData()

                        Dim rowsFetched As Integer = dt.Rows.Count

                        ' Rows beyond MaxRows are cut and the entry is flagged; with MaxRows 500
                        ' and 620 rows returned, the first 500 are kept and IsMaxRows is True. If
                        ' MaxRows is Nothing, the nullable comparison yields Nothing, which If
                        ' treats as False, so nothing is trimmed.
                        If rowsFetched > cacheResult.MaxRows Then
                            cacheResult.IsMaxRows = True
                            ' CopyToDataTable builds a new table from the first MaxRows rows. With
                            ' MaxRows 0 and any rows returned, Take yields nothing and
                            ' CopyToDataTable throws, which the general Catch records.
                            dt = dt.AsEnumerable.Take(cacheResult.MaxRows.Value).CopyToDataTable
                        End If

                        cacheResult.MasterData = dt

                        ' Only a fill that completed reaches this Add, so a failed query is never
                        ' cached. The entry is stored before Finalise runs on it.
                        CacheItemList.Add(cacheResult)

                        cacheResult.Finalise(compositeUsername, procStarted, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlException
                        ' SqlException and other exceptions go into different Finalise argument
                        ' positions; the exception raised for a failed OpenConn lands in the
                        ' general one.
                        cacheResult.Finalise(compositeUsername, procStarted, Nothing, Nothing, sqlEx, False)
                    Catch ex As Exception
                        cacheResult.Finalise(compositeUsername, procStarted, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs on success and failure alike, so the connection and adapter are
                        ' released before any result is returned.
                        sqlConn?.CloseConn()
                        sqlConn.Dispose()
                        sdp.Dispose()
                    End Try

                    ' A failed load returns here, before the IsMaxRows handler and ApplyLinq are
                    ' applied.
                    If Not cacheResult.Success Then
                        Return cacheResult
                    End If
                End If

                ' Fires for cache hits as well as fresh loads whenever the stored result was
                ' truncated, so the handler is called each time that data is served.
                If cacheResult.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheResult)
                End If

                ' The caller receives whatever ApplyLinq yields for this WebUID; the entry kept in
                ' CacheItemList is the object it was called on.
                Return cacheResult.ApplyLinq(WebUID)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Inserts when TaxGiftID is Nothing and updates when it is supplied, via usp_SaveTaxGift.
        ''' The procedure's output value for TaxGiftID becomes ReturnValue, which after an insert is
        ''' the new ID, and errors are recorded on the returned ProcResult through Finalise.
        ''' </summary>
        Public Function [Save](TaxGiftID As Integer?, TaxReturnID As Integer?, TSJTypeID As Integer?, CurrencyID As Integer?, GiftAmt As Decimal?, GiftDate As Date?, GiftDesc As String, GiftToFromText As String, GiftReasonText As String, TaxRelationshipID As Integer?, OtherRelationshipText As String, GiftCorpTypeID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult
            Dim params As New List(Of SqlParameter)

            Dim compositeUsername As String = Nothing

            ' Fixed from the incoming ID; it sets the ChangeLogHelper mode and the action code
            ' written to the change log.
            Dim isUpdate As Boolean = TaxGiftID IsNot Nothing
            ' Read once here; unlike Delete, Save never replaces it with a per-user setting.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' InputOutput so the procedure can send the ID back; on an insert TaxGiftID is
                ' Nothing going in, and the generated ID is read from this parameter after
                ' ExecuteNonQuery.
                params.Add(ParameterHelper.CreateParameter("TaxGiftID", SqlDbType.Int, ParameterDirection.InputOutput, TaxGiftID))
                params.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                params.Add(ParameterHelper.CreateParameter("TSJTypeID", SqlDbType.Int, ParameterDirection.Input, TSJTypeID))
                params.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
                params.Add(ParameterHelper.CreateParameter("GiftAmt", SqlDbType.Decimal, ParameterDirection.Input, GiftAmt))
                params.Add(ParameterHelper.CreateParameter("GiftDate", SqlDbType.Date, ParameterDirection.Input, GiftDate))
                params.Add(ParameterHelper.CreateParameter("GiftDesc", SqlDbType.VarChar, ParameterDirection.Input, GiftDesc))
                params.Add(ParameterHelper.CreateParameter("GiftToFromText", SqlDbType.VarChar, ParameterDirection.Input, GiftToFromText))
                params.Add(ParameterHelper.CreateParameter("GiftReasonText", SqlDbType.VarChar, ParameterDirection.Input, GiftReasonText))
                params.Add(ParameterHelper.CreateParameter("TaxRelationshipID", SqlDbType.Int, ParameterDirection.Input, TaxRelationshipID))
                params.Add(ParameterHelper.CreateParameter("OtherRelationshipText", SqlDbType.VarChar, ParameterDirection.Input, OtherRelationshipText))
                params.Add(ParameterHelper.CreateParameter("GiftCorpTypeID", SqlDbType.Int, ParameterDirection.Input, GiftCorpTypeID))

                Dim result As New ProcResult With {
                    .ProcName = "usp_SaveTaxGift",
                    .RootName = "TaxGift",
                    .Parameters = params,
                    .ProcType = ProcType.Save
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim logHelper As New ChangeLogHelper(isUpdate, False, False)
                Dim oldItem As CacheItem = Nothing
                ' The old values start as Nothing, so on an insert, or when the old row is not
                ' found, each comparison below is made against Nothing.
                Dim oldData_TaxGiftID As Integer? = Nothing
                Dim oldData_TaxReturnID As Integer? = Nothing
                Dim oldData_TSJTypeID As Integer? = Nothing
                Dim oldData_CurrencyID As Integer? = Nothing
                Dim oldData_GiftAmt As Decimal? = Nothing
                Dim oldData_GiftDate As Date? = Nothing
                Dim oldData_GiftDesc As String = Nothing
                Dim oldData_GiftToFromText As String = Nothing
                Dim oldData_GiftReasonText As String = Nothing
                Dim oldData_TaxRelationshipID As Integer? = Nothing
                Dim oldData_OtherRelationshipText As String = Nothing
                Dim oldData_GiftCorpTypeID As Integer? = Nothing

                If hasChangeLog Then
                    If isUpdate Then
                        ' Reads the row as it stands before the save, with no WebUID; a failed
                        ' read stops the save before any database write.
                        oldItem = RENNONOR.DataLayer.TaxGift.Get(TaxGiftID, Nothing)

                        If Not oldItem.Success Then
                            result.Finalise(Nothing, Nothing, oldItem.ExtendedErrorMessage, Nothing, Nothing, False)
                            Return result
                        End If

                        ' An empty result leaves every old value as Nothing, and the save still
                        ' goes ahead.
                        If GeneralHelpers.IsNotEmpty(oldItem.Data) Then
                            oldData_TaxGiftID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.TaxGiftID)
                            oldData_TaxReturnID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.TaxReturnID)
                            oldData_TSJTypeID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.TSJTypeID)
                            oldData_CurrencyID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.CurrencyID)
                            oldData_GiftAmt = oldItem.Data.Rows(0).Field(Of Decimal?)(Fields.GiftAmt)
                            oldData_GiftDate = oldItem.Data.Rows(0).Field(Of Date?)(Fields.GiftDate)
                            oldData_GiftDesc = oldItem.Data.Rows(0).Field(Of String)(Fields.GiftDesc)
                            oldData_GiftToFromText = oldItem.Data.Rows(0).Field(Of String)(Fields.GiftToFromText)
                            oldData_GiftReasonText = oldItem.Data.Rows(0).Field(Of String)(Fields.GiftReasonText)
                            oldData_TaxRelationshipID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.TaxRelationshipID)
                            oldData_OtherRelationshipText = oldItem.Data.Rows(0).Field(Of String)(Fields.OtherRelationshipText)
                            oldData_GiftCorpTypeID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.GiftCorpTypeID)
                        End If
                    End If

                    ' Each Compare receives a display label, the new value and the old value.
                    ' Lookup fields also receive the names for both IDs, fetched only when that ID
                    ' is not Nothing; the ?. after SafeRows lets a missing row give a Nothing
                    ' name.
                    logHelper.Compare("TaxGiftID", TaxGiftID, oldData_TaxGiftID)
                    logHelper.Compare("TaxReturnID", TaxReturnID, oldData_TaxReturnID)
                    ' For example, if TSJTypeID changes from 3 to 5, TSJType.Get runs twice and
                    ' the TSJTypeName values for 3 and 5 are passed alongside the two IDs.
                    logHelper.Compare("Gift Relates To", TSJTypeID, oldData_TSJTypeID, If(TSJTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(TSJTypeID, False, Nothing).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTypeName)), If(oldData_TSJTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(oldData_TSJTypeID, False, Nothing).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTypeName)))
                    logHelper.Compare("Currency", CurrencyID, oldData_CurrencyID, If(CurrencyID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(CurrencyID, False, False, Nothing).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CurrencyCode)), If(oldData_CurrencyID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(oldData_CurrencyID, False, False, Nothing).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CurrencyCode)))
                    logHelper.Compare("Gift Amt", GiftAmt, oldData_GiftAmt)
                    logHelper.Compare("Gift Date", GiftDate, oldData_GiftDate, Nothing, Nothing, True)
                    logHelper.Compare("Gift Description", GiftDesc, oldData_GiftDesc)
                    logHelper.Compare("From Corporatoin", GiftToFromText, oldData_GiftToFromText)
                    logHelper.Compare("Reason for Gift", GiftReasonText, oldData_GiftReasonText)
                    logHelper.Compare("Relationship Type", TaxRelationshipID, oldData_TaxRelationshipID, If(TaxRelationshipID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxRelationship.Get(TaxRelationshipID, False, Nothing).Data, 0)?.Field(Of String)(Silos.TaxRelationship.Fields.TaxRelationshipName)), If(oldData_TaxRelationshipID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxRelationship.Get(oldData_TaxRelationshipID, False, Nothing).Data, 0)?.Field(Of String)(Silos.TaxRelationship.Fields.TaxRelationshipName)))
                    logHelper.Compare("Other Relationship", OtherRelationshipText, oldData_OtherRelationshipText)
                    logHelper.Compare("Corporation or Partnership?", GiftCorpTypeID, oldData_GiftCorpTypeID, If(GiftCorpTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.GiftCorpType.Get(GiftCorpTypeID, Nothing).Data, 0)?.Field(Of String)(Silos.GiftCorpType.Fields.GiftCorpTypeName)), If(oldData_GiftCorpTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.GiftCorpType.Get(oldData_GiftCorpTypeID, Nothing).Data, 0)?.Field(Of String)(Silos.GiftCorpType.Fields.GiftCorpTypeName)))

                End If

                Dim sqlConn As New Connection
                Dim sqlcmd As SqlCommand
                Dim procStarted As Long = DateTime.Now.Ticks

                Try
                    ' As in Get, a failed open becomes an exception so the general Catch records
                    ' ConnectionError.
                    If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(sqlConn.ConnectionError)
                    End If

                    sqlcmd = New SqlCommand()
                    With sqlcmd
                        .Connection = sqlConn.Conn
                        .CommandType = CommandType.StoredProcedure
                        ' The timeout is read from the settings for usp_SaveTaxGift at call time
                        ' rather than kept on the result.
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTaxGift)
                        .CommandText = result.ProcName
                        .Parameters.AddRange(params.ToArray)
                    End With

                    sqlcmd.ExecuteNonQuery()

                    ' The lookup by "@TaxGiftID" relies on CreateParameter naming its parameters
                    ' with an @ prefix. A DBNull output counts as a failure: the thrown exception
                    ' goes to the general Catch, ReturnValue stays unset, and Finalise records the
                    ' error.
                    If sqlcmd.Parameters.Item("@TaxGiftID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for TaxGiftID")
                    Else
                        ' DirectCast unboxes the Integer the procedure returned into Integer?.
                        result.ReturnValue = DirectCast(sqlcmd.Parameters.Item("@TaxGiftID").Value, Integer?)
                    End If

                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveTaxGift)         'for remove from web cache

                    result.Finalise(compositeUsername, procStarted, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    result.Finalise(compositeUsername, procStarted, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    result.Finalise(compositeUsername, procStarted, Nothing, ex, Nothing, False)
                Finally
                    Dim newItem As CacheItem
                    Dim newData_TaxReturnID As Integer? = Nothing
                    Dim newDataDelivery As String = Nothing

                    ' Runs whether or not the save succeeded, and before the change-log block
                    ' re-reads the saved row.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' The log entry is written only when logging is on, the save succeeded and
                    ' logHelper.HasChanges is True.
                    If hasChangeLog AndAlso result.Success AndAlso logHelper.HasChanges Then
                        ' Re-reads the saved row by ReturnValue, the generated ID after an insert,
                        ' to get its GiftFullName and TaxReturnID for the log entry.
                        newItem = RENNONOR.DataLayer.TaxGift.Get(result.ReturnValue, Nothing)

                        newData_TaxReturnID = GeneralHelpers.SafeRows(newItem.Data, 0)?.Field(Of Integer?)(Fields.TaxReturnID)

                        ' The tax return's full name is looked up only when the saved row has a
                        ' TaxReturnID.
                        If newData_TaxReturnID IsNot Nothing Then
                            newDataDelivery = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(newData_TaxReturnID, Nothing).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TaxReturnFullName)
                        End If

                        ' Action code 2 is written for an update and 1 for an insert, while Delete
                        ' passes ChangeLogType.D. Unlike Delete, this call sits in the Finally,
                        ' outside the Catch blocks, so an exception here is not recorded through
                        ' Finalise.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, If(isUpdate, 2, 1), logHelper.ChangeText, result.ReturnValue, GeneralHelpers.SafeRows(newItem.Data, 0)?.Field(Of String)(Fields.GiftFullName), newData_TaxReturnID, newDataDelivery, Constants.Enums.DBChangeLogKey.TaxGift, Nothing, Nothing, Nothing)
                    End If

                    sqlConn?.CloseConn()
                    sqlConn.Dispose()
                End Try

                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Deletes one TaxGift through usp_DeleteTaxGift, sending WebUID to the procedure with the
        ''' ID. With a WebUID, the caller must pass a user lookup, a role check and a row-security
        ''' check, in that order, before anything is shown or deleted. Any failed or empty answer
        ''' returns a ProcResult carrying the reason.
        ''' </summary>
        Public Function [Delete](TaxGiftID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
            Dim params As New List(Of SqlParameter)

            Dim compositeUsername As String = Nothing

            ' Starts from the global flag; a call with a WebUID overwrites it below.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' Both parameters are Input only; unlike Save, nothing is read back from the
                ' procedure.
                params.Add(ParameterHelper.CreateParameter("TaxGiftID", SqlDbType.Int, ParameterDirection.Input, TaxGiftID))
                params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim result As New ProcResult With {
                    .ProcName = "usp_DeleteTaxGift",
                    .RootName = "TaxGift",
                    .Parameters = params,
                    .ProcType = ProcType.Delete
                }

                ' Same gate as Get: with row security on and no WebUID, nothing is deleted and the
                ' result is finalised with True as the last argument.
                If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return result
                End If

                If WebUID IsNot Nothing Then
                    Dim userCache As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                    If Not userCache.Success Then
                        result.Finalise(compositeUsername, Nothing, userCache.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If

                    compositeUsername = userCache.Data.Rows.Item(0).Field(Of String)(DBUser_DALSecurity.Fields.CompositeUsername)
                    ' The user's own HasChangeLog setting replaces the global flag read earlier.
                    ' For a delete with a WebUID, logging depends on the user, not on RENNONOR.
                    hasChangeLog = userCache.Data.Rows.Item(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HasChangeLog)

                    ' The user's UserRoleID from the same user row is checked with
                    ' DBUserRoleSecurity_IsFullAccess. A successful but empty answer is a refusal
                    ' and yields the role-security message below.
                    userCache = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userCache.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.UserRoleID))

                    If Not userCache.Success Then
                        result.Finalise(compositeUsername, Nothing, userCache.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If

                    If GeneralHelpers.IsEmpty(userCache.Data) Then
                        result.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If

                    ' Row security is checked for ClientID, which defaults to Nothing, together
                    ' with WebUID; again, a successful but empty result is a refusal.
                    userCache = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)

                    If Not userCache.Success Then
                        result.Finalise(compositeUsername, Nothing, userCache.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If

                    If GeneralHelpers.IsEmpty(userCache.Data) Then
                        result.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return result
                    End If
                End If

                ' Shown only after every permission check has passed, so the early returns above
                ' never display it.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Constructed with the second flag set for a delete; each Compare below passes
                ' Nothing as the new value against the stored one.
                Dim logHelper As New ChangeLogHelper(False, True, False)
                Dim oldItem As CacheItem = Nothing
                Dim oldData_TaxGiftID As Integer? = Nothing
                Dim oldData_TaxReturnID As Integer? = Nothing
                Dim oldData_TSJTypeID As Integer? = Nothing
                Dim oldData_CurrencyID As Integer? = Nothing
                Dim oldData_GiftAmt As Decimal? = Nothing
                Dim oldData_GiftDate As Date? = Nothing
                Dim oldData_GiftDesc As String = Nothing
                Dim oldData_GiftToFromText As String = Nothing
                Dim oldData_GiftReasonText As String = Nothing
                Dim oldData_TaxRelationshipID As Integer? = Nothing
                Dim oldData_OtherRelationshipText As String = Nothing
                Dim oldData_GiftCorpTypeID As Integer? = Nothing
                Dim oldDataDelivery_TaxReturnID As Integer? = Nothing
                Dim oldDataDelivery As String = Nothing

                ' The old row is read before usp_DeleteTaxGift runs, because the log entry is
                ' built from it; this read and the name lookups below pass WebUID.
                If hasChangeLog Then
                    oldItem = RENNONOR.DataLayer.TaxGift.Get(TaxGiftID, WebUID)

                    ' If the read fails, the delete is abandoned before the database is touched.
                    If Not oldItem.Success Then
                        result.Finalise(Nothing, Nothing, oldItem.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return result
                    End If

                    ' The tax return's ID and full name are captured separately for the two
                    ' TaxReturn arguments of ChangeLog.Save.
                    oldDataDelivery_TaxReturnID = GeneralHelpers.SafeRows(oldItem.Data, 0)?.Field(Of Integer?)(Fields.TaxReturnID)

                    If oldDataDelivery_TaxReturnID IsNot Nothing Then
                        oldDataDelivery = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(oldDataDelivery_TaxReturnID, WebUID).Data, 0)?.Field(Of String)(Silos.TaxReturn_Simple.Fields.TaxReturnFullName)
                    End If

                    ' If no row is found, the comparisons are skipped and no log entry is written
                    ' later, but the delete still runs.
                    If GeneralHelpers.IsNotEmpty(oldItem.Data) Then
                        oldData_TaxGiftID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.TaxGiftID)
                        oldData_TaxReturnID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.TaxReturnID)
                        oldData_TSJTypeID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.TSJTypeID)
                        oldData_CurrencyID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.CurrencyID)
                        oldData_GiftAmt = oldItem.Data.Rows(0).Field(Of Decimal?)(Fields.GiftAmt)
                        oldData_GiftDate = oldItem.Data.Rows(0).Field(Of Date?)(Fields.GiftDate)
                        oldData_GiftDesc = oldItem.Data.Rows(0).Field(Of String)(Fields.GiftDesc)
                        oldData_GiftToFromText = oldItem.Data.Rows(0).Field(Of String)(Fields.GiftToFromText)
                        oldData_GiftReasonText = oldItem.Data.Rows(0).Field(Of String)(Fields.GiftReasonText)
                        oldData_TaxRelationshipID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.TaxRelationshipID)
                        oldData_OtherRelationshipText = oldItem.Data.Rows(0).Field(Of String)(Fields.OtherRelationshipText)
                        oldData_GiftCorpTypeID = oldItem.Data.Rows(0).Field(Of Integer?)(Fields.GiftCorpTypeID)

                        logHelper.Compare("TaxGiftID", Nothing, oldData_TaxGiftID)
                        logHelper.Compare("TaxReturnID", Nothing, oldData_TaxReturnID)
                        ' For example, an old TSJTypeID of 4 is compared with Nothing as the new
                        ' ID, and only the TSJTypeName for 4 is looked up.
                        logHelper.Compare("Gift Relates To", Nothing, oldData_TSJTypeID, Nothing, If(oldData_TSJTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TSJType.Get(oldData_TSJTypeID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TSJType.Fields.TSJTypeName)))
                        logHelper.Compare("Currency", Nothing, oldData_CurrencyID, Nothing, If(oldData_CurrencyID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(oldData_CurrencyID, False, False, WebUID).Data, 0)?.Field(Of String)(Silos.Currency.Fields.CurrencyCode)))
                        logHelper.Compare("Gift Amt", Nothing, oldData_GiftAmt)
                        logHelper.Compare("Gift Date", Nothing, oldData_GiftDate, Nothing, Nothing, True)
                        logHelper.Compare("Gift Description", Nothing, oldData_GiftDesc)
                        logHelper.Compare("From Corporatoin", Nothing, oldData_GiftToFromText)
                        logHelper.Compare("Reason for Gift", Nothing, oldData_GiftReasonText)
                        logHelper.Compare("Relationship Type", Nothing, oldData_TaxRelationshipID, Nothing, If(oldData_TaxRelationshipID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxRelationship.Get(oldData_TaxRelationshipID, False, WebUID).Data, 0)?.Field(Of String)(Silos.TaxRelationship.Fields.TaxRelationshipName)))
                        logHelper.Compare("Other Relationship", Nothing, oldData_OtherRelationshipText)
                        logHelper.Compare("Corporation or Partnership?", Nothing, oldData_GiftCorpTypeID, Nothing, If(oldData_GiftCorpTypeID Is Nothing, Nothing, GeneralHelpers.SafeRows(RENNONOR.DataLayer.GiftCorpType.Get(oldData_GiftCorpTypeID, WebUID).Data, 0)?.Field(Of String)(Silos.GiftCorpType.Fields.GiftCorpTypeName)))
                    End If
                End If

                Dim sqlConn As New Connection
                Dim sqlcmd As SqlCommand
                Dim procStarted As Long = DateTime.Now.Ticks

                Try
                    If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(sqlConn.ConnectionError)
                    End If

                    sqlcmd = New SqlCommand()
                    With sqlcmd
                        .Connection = sqlConn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxGift)
                        .CommandText = result.ProcName
                        .Parameters.AddRange(params.ToArray)
                    End With

                    sqlcmd.ExecuteNonQuery()

                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxGift)         'for remove from web cache

                    ' oldItem is Nothing when logging is off, and AndAlso stops before
                    ' oldItem.Data is touched in that case. The entry is written only after
                    ' ExecuteNonQuery has returned, so a failed delete is never logged; being
                    ' inside the Try, an error from ChangeLog.Save is recorded through the Catch
                    ' blocks.
                    If hasChangeLog AndAlso GeneralHelpers.IsNotEmpty(oldItem.Data) Then
                        ' Unlike Save, the ID logged is the one read from the old row, and WebUID
                        ' is passed through to the log.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, Constants.Enums.ChangeLogType.D, logHelper.ChangeText, oldData_TaxGiftID, oldItem.Data.Rows.Item(0).Field(Of String)(Fields.GiftFullName), oldDataDelivery_TaxReturnID, oldDataDelivery, Constants.Enums.DBChangeLogKey.TaxGift, WebUID, Nothing, Nothing)
                    End If

                    result.Finalise(compositeUsername, procStarted, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    result.Finalise(compositeUsername, procStarted, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    result.Finalise(compositeUsername, procStarted, Nothing, ex, Nothing, False)
                Finally
                    ' Runs after success and failure alike, as ExpireSaveRelatedCache does in
                    ' Save.
                    CacheExpiry.ExpireDeleteRelatedCache()

                    sqlConn?.CloseConn()
                    sqlConn.Dispose()
                End Try

                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
