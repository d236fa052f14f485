' Reads and deletes tax return data through stored procedures, keeping read results in an
' in-memory cache held by each API instance. Get first drops expired entries, then looks for a
' cached item with the same TaxReturnID. Only on a miss does it open a connection with the
' credentials given to the constructor, fill a DataTable and cache it. Delete runs its procedure
' directly and reports the outcome through a ProcResult rather than by throwing. Both methods set
' LastActivityDateTime and invoke HideDALHourGlass in a Finally block.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn

Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Shared by every Get call on this instance; items enter only after a successful fill and
    ''' leave once their ExpiryDateTime has passed.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item carries this id, so no match and duplicate
            ' ids both give False; ids are the tick counts set when an item is loaded.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem
        ' Starts as an empty item for the requested id, then is replaced by a cached match or
        ' filled from the database below.
        Dim cacheItem As New CacheItem(TaxReturnID)
        cacheItem.ProcName = "usp_GetTaxReturn"      ' MapProcName acts as a key for SQL DB Web System Cache
        cacheItem.RootName = "TaxReturn"
        cacheItem.RootDisplayName = "TDO"                     ' Added to nest TDO grid under TDO. group and to allow TDO grid to be opened from individual TDO item.

        Dim CriteriaDesc As String = Nothing

        RENNONOR.LastActivityDateTime = Now


        Try

            REM Remove CacheItems from the list that have expired
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Each item is taken once and re-added only if it has not expired; the default
                ' BlockingCollection store is first-in first-out, so looping the starting Count
                ' visits every item exactly once.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now() Then CacheItemList.Add(taken)
            Next

            REM If no cache, search for matching CacheItem in the cache
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                REM If SearchCache is Max Rows, then all children are contained and we need to match children on specific params
                REM If SearchCache is not Max Rows, then the cache is the only data available so no need for additional seaching params
                If cachedItem.IsMaxRows Then
                    ' Items with the latest expiry are checked first, and in either branch the
                    ' first exact TaxReturnID match is used.
                    If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        cacheItem = cachedItem
                        Exit For
                    End If
                ElseIf GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                    cacheItem = cachedItem
                    Exit For
                End If
            Next

            REM No cache, so go get the data
            If cacheItem.MasterData Is Nothing Then
                ' The tick count at load time becomes the id that CacheExists looks up.
                cacheItem.CacheItemID = Now().Ticks
                REM load db connection setting from Framework.Common cache
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn)
                ' Timeout, expiry minutes and row limit are all read for this procedure, so each
                ' loaded item carries the settings it was fetched with.
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn)

                Dim dbQuery As New Framework.Connection
                Dim sqlCommand As SqlClient.SqlCommand
                Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
                Dim dataTable As New System.Data.DataTable

                Dim MasterStart As Long = Now().Ticks
                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()


                    ' A failed open is turned into an exception so the Catch below records it on
                    ' the item and nothing is cached.
                    If Not dbQuery.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        REM Database connection error
                        Throw New Exception(dbQuery.ConnectionError)
                    End If


                    sqlCommand = New SqlClient.SqlCommand With {
                        .Connection = dbQuery.Conn,
                        .CommandType = Data.CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }
                    sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    sqlDataAdapter.SelectCommand = sqlCommand

                    ' BeginLoadData suspends notifications, index upkeep and constraints during
                    ' Fill; EndLoadData turns them back on.
                    dataTable.BeginLoadData()
                    sqlDataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    REM Has the IResponse reached the specified max rows? 
                    If dataTable.Rows.Count > cacheItem.MaxRows Then
                        REM Reduce the data to MaxRows
                        cacheItem.IsMaxRows = True
                        ' Only more rows than the limit sets the flag: with MaxRows 500, 501 rows
                        ' become 500 and IsMaxRows is True, while exactly 500 rows leave it False.
                        dataTable = dataTable.AsEnumerable().Take(cacheItem.MaxRows).CopyToDataTable()
                    End If

                    cacheItem.MasterData = dataTable
                    ' Reached only after a successful fill, so a failed query never enters the
                    ' cache.
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(CriteriaDesc, MasterStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SQL errors go in their own argument slot, apart from other exceptions.
                    cacheItem.Finalise(CriteriaDesc, MasterStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheItem.Finalise(CriteriaDesc, MasterStart, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether or not the query succeeded, so the connection is closed before
                    ' the result is checked.
                    If Not dbQuery Is Nothing Then
                        dbQuery.CloseConn()
                    End If
                    dbQuery.Dispose()
                    sqlDataAdapter.Dispose()
                End Try

                REM Does cacheItem contain an exception from above?
                If Not cacheItem.Success Then
                    ' A failed item returns here without the max-rows callback.
                    Return cacheItem
                End If

            End If

            ' Also fires on cache hits whose stored item was truncated when it was loaded.
            If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
            Return cacheItem

        Finally
            ' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Sends only TaxReturnID to usp_DeleteTaxReturn; the outcome, including any exception, comes
    ''' back inside the ProcResult.
    ''' </summary>
    Public Function Delete(TaxReturnID As Integer?, Optional ClientID As Integer? = Nothing) As Framework.ProcResult
    
        Dim sqlParameters As New List(Of SqlClient.SqlParameter)
        Dim ErrorMessage As String = Nothing
        RENNONOR.LastActivityDateTime = Now
        
        Try
            sqlParameters.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", System.Data.SqlDbType.Int, Data.ParameterDirection.Input, TaxReturnID))
            Dim pr_Result As New Framework.ProcResult() With {.ProcName = "usp_DeleteTaxReturn", .RootName = "TaxReturn", .Parameters = sqlParameters, .ProcType = Constants.Enums.ProcType.DELETE}

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim dbConnection As New Framework.Connection
            Dim MasterStart As Long = Now().Ticks
            Try
                If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(dbConnection.ConnectionError)
                End If

                Dim sqlCommand As New SqlClient.SqlCommand With {
                    .Connection = dbConnection.Conn,
                    .CommandType = System.Data.CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTaxReturn),
                    .CommandText = pr_Result.ProcName
                }
                sqlCommand.Parameters.AddRange(sqlParameters.ToArray)
                sqlCommand.ExecuteNonQuery()

                REM Expire DBWebID for this DALID
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteTaxReturn)

                pr_Result.Finalise(ErrorMessage, MasterStart, Nothing, Nothing, Nothing, False)

            Catch es As SqlClient.SqlException
                pr_Result.Finalise(ErrorMessage, MasterStart, Nothing, Nothing, es, False)
            Catch ex As Exception
                pr_Result.Finalise(ErrorMessage, MasterStart, Nothing, ex, Nothing, False)
            Finally
                ' Runs even when the delete failed, so related caches are expired on every
                ' attempt.
                CacheExpiry.ExpireDeleteRelatedCache()
                If Not dbConnection Is Nothing Then
                    dbConnection.CloseConn()
                End If
                dbConnection.Dispose()
            End Try

            ' Errors do not propagate, so callers must inspect the returned ProcResult.
            Return pr_Result

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try



    End Function

End Class
End Namespace
