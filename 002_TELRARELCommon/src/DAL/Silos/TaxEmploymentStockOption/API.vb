' Reads and deletes TaxEmploymentStockOption rows through stored procedures, and keeps read
' results in an in-memory list of cache items that expire. Get first drops expired entries and
' reuses a cached item whose ID matches. Otherwise it fills a DataTable from
' usp_GetTaxEmploymentStockOption, caps it at MaxRows, stores it, and returns the result of
' ApplyLinq for the caller. Delete checks user, role and row security, then reads the current row
' through Get to build a change-log description. It then runs usp_DeleteTaxEmploymentStockOption,
' saves the change log, and has CacheExpiry clear this cache and the related ones. Both methods
' hide the DAL hourglass in an outer Finally on every exit.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxEmploymentStockOption

    Public Class API
        ''' <summary>
        ''' Server, database, user name and password given to OpenConn for every connection that Get
        ''' and Delete open.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds every cached read result. Get prunes it and adds to it, and
        ''' CacheExpiry.ExpireDeleteRelatedCache clears it after any delete.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxEmploymentStockOption"

#Region "Cache Exists"

        ''' <summary>
        ''' True only when exactly one entry has this ID, so two entries sharing an ID also give
        ''' False. IDs are the Now.Ticks values set when Get fills an item.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructor"

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Get"

        ''' <summary>
        ''' Returns at once without querying when row security is on and no WebUID is given,
        ''' finalising the item with its last flag set. Otherwise it serves a matching cached item
        ''' or queries the database, and callers must check Success on the result.
        ''' </summary>
        Public Function [Get](Optional TaxEmploymentStockOptionID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
            Dim resultCacheItem As New CacheItem(TaxEmploymentStockOptionID)
            resultCacheItem.ProcName = "usp_GetTaxEmploymentStockOption"
            resultCacheItem.RootName = "TaxEmploymentStockOption"
            resultCacheItem.RootDisplayName = "TaxEmploymentStockOption"
            Dim compositeUsername As String = Nothing
            RENNONOR.LastActivityDateTime = Now

            Try
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    resultCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return resultCacheItem
                End If

                If WebUID.HasValue Then
                    ' Looks up the caller only to get the composite user name passed to every
                    ' later Finalise. A failed lookup ends Get with that lookup's error message.
                    Dim resultDBUser_DALSecurity As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not resultDBUser_DALSecurity.Success Then
                        resultCacheItem.Finalise(compositeUsername, Nothing, resultDBUser_DALSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return resultCacheItem
                    End If

                    ' Reads row 0 directly, so a successful lookup is expected to return at least
                    ' one row.
                    compositeUsername = resultDBUser_DALSecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                ' The bound is read once, so each entry present at the start is taken exactly
                ' once. The default backing store is a FIFO queue, so re-adding only the unexpired
                ' entries drops the expired ones. For example, three entries with one expired
                ' leave two.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
                Next

                ' Scans newest expiry first, so when several entries match the ID, the one filled
                ' most recently is used. Both branches match by ID alone, whatever IsMaxRows is.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.TaxEmploymentStockOptionID, TaxEmploymentStockOptionID) Then
                            resultCacheItem = cachedItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(cachedItem.TaxEmploymentStockOptionID, TaxEmploymentStockOptionID) Then
                            resultCacheItem = cachedItem
                            Exit For
                        End If
                    End If
                Next

                ' MasterData is still Nothing only for the fresh item built above, meaning no
                ' cached entry matched.
                If resultCacheItem.MasterData Is Nothing Then
                    ' The tick count becomes the ID that CacheExists looks up.
                    resultCacheItem.CacheItemID = Now.Ticks
                    ' Timeout, cache lifetime and row cap are all looked up per procedure rather
                    ' than fixed here.
                    resultCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxEmploymentStockOption)
                    resultCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxEmploymentStockOption)
                    resultCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxEmploymentStockOption)
                    Dim dbConnection As New TELRAREL.Common.DAL.Framework.Connection
                    Dim command As SqlCommand
                    Dim dataAdapter As New SqlDataAdapter
                    Dim resultTable As New DataTable()
                    Dim startDateTime As Long = Now.Ticks
                    ' Records on the item the parameter list used for this query.
                    resultCacheItem.Parameters = resultCacheItem.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception so that it reaches the general
                        ' Catch and is reported through Finalise like any other error.
                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(dbConnection.ConnectionError)
                        End If

                        command = New SqlCommand With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = resultCacheItem.QueryTimeout,
                        .CommandText = resultCacheItem.ProcName
                    }
                        command.Parameters.AddRange(resultCacheItem.SQLParameters.ToArray)

                        dataAdapter.SelectCommand = command

                        ' Suspends notifications and constraint checks while Fill loads, and turns
                        ' them back on afterwards.
                        resultTable.BeginLoadData()
                        dataAdapter.Fill(resultTable)
                        resultTable.EndLoadData()

                        Dim resultRows = resultTable.Rows.Count
                        ' The item is flagged only when the rows exceed the cap. For example,
                        ' MaxRows 500 with 501 rows keeps the first 500 and sets IsMaxRows. If
                        ' MaxRows is 0 and rows come back, Take yields nothing and CopyToDataTable
                        ' throws, which the general Catch reports.
                        Dim resultIsMaxRows = resultRows > resultCacheItem.MaxRows
                        If resultIsMaxRows Then
                            resultCacheItem.IsMaxRows = True
                            resultTable = resultTable.AsEnumerable.Take(resultCacheItem.MaxRows).CopyToDataTable
                        End If
                        resultCacheItem.MasterData = resultTable
                        ' Reached only after Fill succeeds, so failed queries are never cached. A
                        ' later Get with the same ID reuses this item until it expires.
                        CacheItemList.Add(resultCacheItem)
                        resultCacheItem.Finalise(compositeUsername, startDateTime, Nothing, Nothing, Nothing, False)
                    Catch sqlEx As SqlException
                        resultCacheItem.Finalise(compositeUsername, startDateTime, Nothing, Nothing, sqlEx, False)
                    Catch ex As Exception
                        resultCacheItem.Finalise(compositeUsername, startDateTime, Nothing, ex, Nothing, False)
                    Finally
                        If dbConnection IsNot Nothing Then
                            dbConnection.CloseConn()
                        End If
                        dbConnection.Dispose()
                        dataAdapter.Dispose()
                    End Try
                    ' Failures return here, before the max-rows handler and ApplyLinq run.
                    If Not resultCacheItem.Success Then Return resultCacheItem
                End If

                ' Fires for cached items as well as fresh ones, so the max-rows handler runs on
                ' every Get that returns a capped result.
                If resultCacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(resultCacheItem)
                End If

                ' Callers receive the item produced by ApplyLinq for this WebUID. The stored cache
                ' entry is what later Gets match against.
                Return resultCacheItem.ApplyLinq(WebUID)
            Finally
                ' Runs on every exit, including the early returns that never showed the hourglass.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

#Region "Delete"

        ''' <summary>
        ''' ClientID is used only for the row-security check. Callers must check Success on the
        ''' returned ProcResult.
        ''' </summary>
        Public Function Delete(TaxEmploymentStockOptionID As Integer?, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
            Dim parameterCollection As New List(Of SqlParameter)
            Dim compositeUsername As String = Nothing
            ' Starts from the global change-log setting. When a WebUID is given, the user's own
            ' HASCHANGELOG value replaces it.
            Dim resultHasChangeLog As Boolean = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = Now

            Try
                ' Parameters are built before any early exit, so even a rejected result carries
                ' them.
                parameterCollection.Add(
                    ParameterHelper.CreateParameter("TaxEmploymentStockOptionID", SqlDbType.Int, ParameterDirection.Input, TaxEmploymentStockOptionID))
                parameterCollection.Add(
                    ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

                Dim deleteResult As New ProcResult With {
                        .ProcName = "usp_DeleteTaxEmploymentStockOption",
                        .RootName = "TaxEmploymentStockOption",
                        .Parameters = parameterCollection,
                        .ProcType = Enums.ProcType.DELETE
                    }

                ' Same rule as in Get: with row security on and no WebUID, nothing is deleted and
                ' the result is finalised with its last flag set.
                If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                    deleteResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return deleteResult
                End If

                ' Row Security
                If WebUID.HasValue Then
                    Dim userSecurity = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not userSecurity.Success Then
                        deleteResult.Finalise(compositeUsername, Nothing, userSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return deleteResult
                    End If
                    compositeUsername = userSecurity.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    ' Row 0 is read directly here as in Get, so a successful user lookup must
                    ' return a row.
                    resultHasChangeLog = userSecurity.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

                    ' Checks whether the user's role has full access. A failed lookup or an empty
                    ' result stops the delete with a permission message.
                    Dim userRoleSecurity = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, userSecurity.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
                    If Not userRoleSecurity.Success Then
                        deleteResult.Finalise(compositeUsername, Nothing, userRoleSecurity.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return deleteResult
                    End If
                    If userRoleSecurity.Data.IsEmpty Then
                        deleteResult.Finalise(compositeUsername, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
                        Return deleteResult
                    End If

                    ' Row-security lookup for this client and user. An empty result is treated as
                    ' no permission to edit, and nothing is deleted.
                    Dim resultCacheItemRowSecurity_Deny = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                    If Not resultCacheItemRowSecurity_Deny.Success Then
                        deleteResult.Finalise(compositeUsername, Nothing, resultCacheItemRowSecurity_Deny.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return deleteResult
                    End If
                    If resultCacheItemRowSecurity_Deny.Data.IsEmpty Then
                        deleteResult.Finalise(compositeUsername, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
                        Return deleteResult
                    End If
                End If

                ' Shown only after all security checks pass. The outer Finally hides it again.
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim changeLogBuilder As New ChangeLogHelper(False, True, False)

                ' Get ChangeLog Description
                Dim cacheItemResult As CacheItem = Nothing
                Dim cacheItemTaxReturnID As Integer? = Nothing
                Dim cacheItemTaxReturnFullName As String = Nothing
                Dim TaxEmploymentStockOptionID_Original As Integer? = Nothing
                ' The row must be read before the delete runs, because it is gone afterwards. The
                ' read goes through the shared Get, so it can be served from cache.
                If resultHasChangeLog Then
                    cacheItemResult = RENNONOR.DataLayer.TaxEmploymentStockOption.Get(TaxEmploymentStockOptionID, WebUID)
                    If Not cacheItemResult.Success Then
                        deleteResult.Finalise(Nothing, Nothing, cacheItemResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return deleteResult
                    End If
                    ' SafeRows with ?. yields Nothing when no row came back, so the tax return
                    ' name is looked up only for an existing ID.
                    cacheItemTaxReturnID = GeneralHelpers.SafeRows(cacheItemResult.Data, 0)?.Field(Of Integer?)(Fields.TAXRETURNID)
                    If cacheItemTaxReturnID.HasValue Then
                        cacheItemTaxReturnFullName = GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxReturn_Simple.Get(cacheItemTaxReturnID, WebUID).Data, 0)?.Field(Of String)(TaxReturn_Simple.Fields.TAXRETURNFULLNAME)
                    End If
                    If cacheItemResult.Data.IsNotEmpty Then
                        TaxEmploymentStockOptionID_Original = cacheItemResult.Data.Rows(0).Field(Of Integer?)(Fields.TAXEMPLOYMENTSTOCKOPTIONID)
                        Dim TaxEmployerID_Original As Integer? = cacheItemResult.Data.Rows(0).Field(Of Integer?)(Fields.TAXEMPLOYERID)
                        Dim CompensationTypeID_Original As Integer? = cacheItemResult.Data.Rows(0).Field(Of Integer?)(Fields.COMPENSATIONTYPEID)
                        Dim OtherCompensationTypeName_Original As String = cacheItemResult.Data.Rows(0).Field(Of String)(Fields.OTHERCOMPENSATIONTYPENAME)
                        Dim GrantDate_Original As Date? = cacheItemResult.Data.Rows(0).Field(Of Date?)(Fields.GRANTDATE)
                        Dim ExerciseDate_Original As Date? = cacheItemResult.Data.Rows(0).Field(Of Date?)(Fields.EXERCISEDATE)
                        Dim CurrencyID_Original As Integer? = cacheItemResult.Data.Rows(0).Field(Of Integer?)(Fields.CURRENCYID)
                        Dim GrantPrice_Original As Decimal? = cacheItemResult.Data.Rows(0).Field(Of Decimal?)(Fields.GRANTPRICE)
                        Dim ExercisePrice_Original As Decimal? = cacheItemResult.Data.Rows(0).Field(Of Decimal?)(Fields.EXERCISEPRICE)
                        Dim NoOfShares_Original As Decimal? = cacheItemResult.Data.Rows(0).Field(Of Decimal?)(Fields.NOOFSHARES)
                        Dim VestDate_Original As Date? = cacheItemResult.Data.Rows(0).Field(Of Date?)(Fields.VESTDATE)

                        ' Each field is passed as its original value with Nothing beside it, so
                        ' the change text lists what the deleted row held.
                        changeLogBuilder.Compare("TaxEmploymentStockOptionID", Nothing, TaxEmploymentStockOptionID_Original, Nothing, Nothing, False)
                        ' For ID fields, the matching display name is looked up through the
                        ' related data layer and passed alongside the ID. A missing ID or row
                        ' gives Nothing.
                        changeLogBuilder.Compare("Employer", Nothing, TaxEmployerID_Original, Nothing, If(TaxEmployerID_Original.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.TaxEmployer.Get(TaxEmployerID_Original, WebUID).Data, 0)?.Field(Of String)(TaxEmployer.Fields.EMPLOYERNAME), Nothing), False)
                        changeLogBuilder.Compare("Compensation Type", Nothing, CompensationTypeID_Original, Nothing, If(CompensationTypeID_Original.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.CompensationType.Get(CompensationTypeID_Original, WebUID).Data, 0)?.Field(Of String)(CompensationType.Fields.COMPENSATIONTYPENAME), Nothing), False)
                        changeLogBuilder.Compare("Other Description", Nothing, OtherCompensationTypeName_Original, Nothing, Nothing, False)
                        changeLogBuilder.Compare("Grant Date", Nothing, GrantDate_Original, Nothing, Nothing, True)
                        changeLogBuilder.Compare("Exercise Date", Nothing, ExerciseDate_Original, Nothing, Nothing, True)
                        changeLogBuilder.Compare("Currency", Nothing, CurrencyID_Original, Nothing, If(CurrencyID_Original.HasValue, GeneralHelpers.SafeRows(RENNONOR.DataLayer.Currency.Get(CurrencyID_Original, False, False, WebUID).Data, 0)?.Field(Of String)(Currency.Fields.CURRENCYCODE), Nothing), False)
                        changeLogBuilder.Compare("Grant Price", Nothing, GrantPrice_Original, Nothing, Nothing, False)
                        changeLogBuilder.Compare("Exercise Price", Nothing, ExercisePrice_Original, Nothing, Nothing, False)
                        changeLogBuilder.Compare("No of Shares", Nothing, NoOfShares_Original, Nothing, Nothing, False)
                        changeLogBuilder.Compare("Vest Date", Nothing, VestDate_Original, Nothing, Nothing, True)
                    End If
                End If

                Dim dbConnection As New TELRAREL.Common.DAL.Framework.Connection
                Dim startDateTime As Long = Now.Ticks
                Try

                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If
                    Dim command As New SqlCommand With {
                            .Connection = dbConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteTaxEmploymentStockOption),
                            .CommandText = deleteResult.ProcName
                    }
                    command.Parameters.AddRange(parameterCollection.ToArray)

                    ' The affected-row count is not checked. Any SQL failure goes to the
                    ' SqlException handler below.
                    command.ExecuteNonQuery()

                    ' Only non-web processes save a cache-expiry entry for this procedure.
                    If Not RENNONOR.IsWeb Then
                        RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_DeleteTaxEmploymentStockOption)
                    End If

                    ' Save Change Log
                    If resultHasChangeLog AndAlso cacheItemResult.Data.IsNotEmpty Then
                        ' AndAlso short-circuits, so cacheItemResult, which stays Nothing when the
                        ' change log is off, is never touched in that case. The log is written
                        ' only after ExecuteNonQuery returns.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing, Enums.ChangeLogType.D, changeLogBuilder.ChangeText, TaxEmploymentStockOptionID_Original, cacheItemResult.Data.Rows(0).Field(Of String)(Fields.TAXEMPLOYMENTSTOCKOPTIONFULLNAME), cacheItemTaxReturnID, cacheItemTaxReturnFullName, Enums.DBChangeLogKey.TaxEmploymentStockOption, WebUID, Nothing, Nothing)
                    End If
                    deleteResult.Finalise(compositeUsername, startDateTime, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    deleteResult.Finalise(compositeUsername, startDateTime, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    deleteResult.Finalise(compositeUsername, startDateTime, Nothing, ex, Nothing, False)
                Finally
                    ' Runs in Finally, so the related caches are cleared whether the delete
                    ' succeeded or failed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If dbConnection IsNot Nothing Then
                        dbConnection.CloseConn()
                    End If
                    dbConnection.Dispose()
                End Try
                ' Success or error is carried in deleteResult. Exceptions from the delete itself
                ' are caught above, not rethrown.
                Return deleteResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

    End Class

End Namespace
