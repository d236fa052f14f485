' Returns the rows of the usp_GetExchangeRateDate_ValidImport stored procedure as a CacheItem, and
' serves a cached result while one has not expired. Every Get first removes expired entries from
' CacheItemList and then uses the remaining entry with the latest expiry. When no entry is left,
' it queries, fills a DataTable, truncates the table to MaxRows and caches the new entry. RENNONOR
' callbacks show a busy indicator during the query, report truncation and hide the indicator on
' every exit.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ExchangeRateDate_ValidImport
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared across calls on this instance; each entry holds one query result with a
        ''' CacheItemID taken from clock ticks.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ExchangeRateDate_ValidImport"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Exactly one matching entry gives True; zero or duplicate ids give False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get]() As CacheItem
            Dim cacheEntry As New CacheItem With {.ProcName = "usp_GetExchangeRateDate_ValidImport", .RootName = "ExchangeRateDate_ValidImport", .RootDisplayName = "ExchangeRateDate_ValidImport"}

            Dim err As String = Nothing

            ' Set on each call, cached or not.
            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Expire stale cache
                For n = 1 To CacheItemList.Count
                    ' The bound is fixed at the starting count, and the default queue appends
                    ' re-added items, so each entry is checked once and only those expiring after
                    ' now are put back.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Takes the latest-expiring entry; if none remains, the new entry above keeps
                ' MasterData as Nothing and triggers the query.
                For Each item In (From cachedItem In CacheItemList Order By cachedItem.ExpiryDateTime Descending)
                    cacheEntry = item
                    Exit For
                Next

                If cacheEntry.MasterData Is Nothing Then

                    ' ****************************************************************************************
                    ' GET MASTER DATA
                    ' ****************************************************************************************
                    cacheEntry.CacheItemID = Date.Now.Ticks
                    cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetExchangeRateDate_ValidImport)
                    cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetExchangeRateDate_ValidImport)
                    cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetExchangeRateDate_ValidImport)

                    Dim dbConnection As New Connection
                    Dim sqlCmd As SqlCommand
                    Dim sqlDa As New SqlDataAdapter
                    Dim sqlDT As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks

                    ' Each read of SQLParameters returns a new list, so the entry and the command
                    ' never share one.
                    cacheEntry.Parameters = cacheEntry.SQLParameters

                    Try
                        ' Shown only when querying; the hide in the outer Finally runs even for
                        ' cache hits.
                        RENNONOR.ShowDALHourGlass?.Invoke
                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open is raised as an exception and is then recorded by the
                            ' general handler through Finalise.
                            Throw New Exception(dbConnection.ConnectionError)
                        Else
                            sqlCmd = New SqlCommand With {
                                .Connection = dbConnection.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = cacheEntry.QueryTimeout,
                                .CommandText = cacheEntry.ProcName
                            }
                            sqlCmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray())
                            sqlDa.SelectCommand = sqlCmd

                            sqlDT.BeginLoadData()
                            sqlDa.Fill(sqlDT)
                            sqlDT.EndLoadData()
                            Dim rowcount As Integer = sqlDT.Rows.Count

                            If rowcount > cacheEntry.MaxRows Then
                                cacheEntry.IsMaxRows = True
                                ' Example: MaxRows 1000 and 1200 rows fetched keeps the first 1000
                                ' rows and sets IsMaxRows.
                                sqlDT = (From row In sqlDT Take cacheEntry.MaxRows).CopyToDataTable()
                            End If

                            cacheEntry.MasterData = sqlDT
                            ' Reached only when filling succeeded, so failed entries are returned
                            ' but never cached.
                            CacheItemList.Add(cacheEntry)
                            cacheEntry.Finalise(err, startTicks)
                        End If
                    Catch ex As SqlException
                        cacheEntry.Finalise(err, startTicks, Sqlex:=ex)
                    Catch ex As Exception
                        cacheEntry.Finalise(err, startTicks, generalex:=ex)
                    Finally
                        dbConnection?.CloseConn()
                        dbConnection.Dispose()
                        sqlDa.Dispose()
                    End Try

                    ' Failures return early without the max-rows callback.
                    If Not cacheEntry.Success Then Return cacheEntry

                End If   ' End of Getting Master Data

                ' Runs for truncated cached entries as well, on every such call.
                If cacheEntry.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)
                Return cacheEntry
            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try
        End Function

    End Class
End Namespace
