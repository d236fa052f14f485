' Serves a list of tax expense rows for an optional TaxReturnID, backed by an in-memory cache of
' CacheItem objects. Each Get call first drops expired entries, then reuses the newest matching
' entry. Only when no entry holds data does it run the stored procedure, cap the rows at MaxRows
' and add the result to the cache. Timeout, expiry and row limit come from RENNONOR.DataLayer for
' this procedure. Failures are not thrown; they are recorded on the returned item through
' Finalise, and the hourglass callbacks bracket every call.
Imports System.Data
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxExpense_USList

Public Class API

    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials


    ''' <summary>
    ''' Shared by all callers of Get; the default backing store of a BlockingCollection is a FIFO
    ''' queue, which the expiry sweep in Get relies on.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxExpense_USList"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so zero matches and duplicate matches
    ''' both give False; IDs come from Date.Now.Ticks at fetch time.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In Me.CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(
        appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)

        Me._appDbCredentials = appDbCredentials
    End Sub


    Public Function [Get](Optional TaxReturnID As Nullable(Of Integer) = Nothing) As CacheItem

        Dim cacheItem As New CacheItem(TaxReturnID)

        cacheItem.ProcName = "usp_GetTaxExpense_USList"
        cacheItem.RootName = "TaxExpense_USList"
        cacheItem.RootDisplayName = "TaxExpense_USList"

        Dim tagReference As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now


        Try


            '--------------------------------------------------------------------------
            'Remove Expired Cache
            '--------------------------------------------------------------------------
            For n = 1 To CacheItemList.Count
                ' The count is read once, so each item present at the start is taken once and, if
                ' still unexpired, re-added at the back of the queue; expired items are simply not
                ' put back.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            '--------------------------------------------------------------------------
            'Check Cache
            '--------------------------------------------------------------------------
            For Each item As CacheItem In (From cachedItem As CacheItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)

                ' Items are scanned newest expiry first, so the most recently cached entry with an
                ' exactly matching TaxReturnID wins, truncated or not; with no match the new empty
                ' item built above is kept.
                If item.IsMaxRows Then

                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then

                        cacheItem = item

                        Exit For

                    End If

                Else

                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then

                        cacheItem = item

                        Exit For
                    End If

                End If

            Next

            '--------------------------------------------------------------------------
            'Fetch Data
            '--------------------------------------------------------------------------
            If cacheItem.MasterData Is Nothing Then

                ' Items enter the cache only after MasterData is set, so this branch normally runs
                ' for the new item; its ID is the current tick count.
                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxExpense_USList)
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxExpense_USList)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxExpense_USList)

                Dim connection As New Connection
                Dim sqlCommand As SqlCommand
                Dim sqlDataAdapter As New SqlDataAdapter
                Dim dataTable As New DataTable
                Dim dtServerNow As Long = Date.Now.Ticks

                'pass params
                cacheItem.Parameters = cacheItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()


                    ' A failed open is turned into an exception so that the generic Catch below
                    ' records it through Finalise.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If

                    sqlCommand = New SqlCommand With {
                        .Connection = connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }

                    ' SQLParameters builds new SqlParameter objects on each read, so these are not
                    ' the ones stored in Parameters and can join this command's collection.
                    sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    sqlDataAdapter.SelectCommand = sqlCommand

                    '---------------------------------------------
                    '126SD-20210113-IncludeClient
                    '---------------------------------------------
                    dataTable.BeginLoadData()
                    sqlDataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()
                    '---------------------------------------------
                    '126ED-20210113-IncludeClient
                    '---------------------------------------------

                    Dim resultCount As Integer = dataTable.Rows.Count
                    ' Example: with MaxRows 500 and 650 rows returned, IsMaxRows is set and only
                    ' the first 500 rows are kept.
                    If resultCount > cacheItem.MaxRows Then

                        cacheItem.IsMaxRows = True

                        dataTable = dataTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable

                    End If

                    cacheItem.MasterData = dataTable

                    ' The item is added before Finalise and only on this success path, so a failed
                    ' fetch never enters the cache.
                    CacheItemList.Add(cacheItem)

                    cacheItem.Finalise(tagReference, dtServerNow)

                Catch ex As SqlException

                    cacheItem.Finalise(tagReference, dtServerNow, sqlException:=ex)

                Catch ex As Exception

                    cacheItem.Finalise(tagReference, dtServerNow, genericException:=ex)

                Finally

                    If Not connection Is Nothing Then

                        connection.CloseConn()
                    End If
                    connection.Dispose()
                    sqlDataAdapter.Dispose()

                End Try

                ' On failure the item is returned without the max-rows callback, and the caller
                ' reads the recorded error from it.
                If Not cacheItem.Success Then

                    '----------------------------------------------------------------------------
                    'Handle Data Layer Failure
                    '----------------------------------------------------------------------------
                    Return cacheItem
                End If


            End If

            ' This runs for cached and freshly fetched truncated results alike.
            If cacheItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If

            Return cacheItem

        Finally

            ' This runs on every return path, including the early failure return and cache hits
            ' where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class

End Namespace
