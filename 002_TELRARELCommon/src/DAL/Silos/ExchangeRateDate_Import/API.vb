' Reads the import status row set through a parameterless stored procedure and keeps it in an
' in-memory cache until it expires. Get first drops expired items and then takes the one with the
' latest expiry. Only when no cached data is found does it query the database, cap the rows at
' MaxRows, add the item to the cache and finalise it. Hourglass callbacks bracket the work, and a
' separate callback reports results that were cut at the row limit.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports Microsoft.Data

Namespace DAL.Silos.ExchangeRateDate_Import
Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ExchangeRateDate_Import"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has the id; duplicates give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As DAL.Silos.ExchangeRateDate_Import.CacheItem

        ' This default item is what gets returned if no cached item survives; its MasterData is
        ' still Nothing, which triggers the database read below.
        Dim CacheItem As New CacheItem With {
            .ProcName = "usp_GetExchangeRateDate_Import",
            .RootName = "ExchangeRateDate_Import",
            .RootDisplayName = "ExchangeRateDate_Import"
            }
        Dim errorInfo As String = Nothing
        Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' The loop count is fixed at the start, so each item is taken once and re-added only
            ' if it is still valid. For example, three items with one expired leave two.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Descending order with Exit For picks the single item that expires last.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                CacheItem = item
                Exit For
            Next

            If CacheItem.MasterData Is Nothing Then

                ' Current ticks serve as a unique id for the new cache entry.
                CacheItem.CacheItemID = DateTime.Now.Ticks
                CacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetExchangeRateDate_Import)
                CacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetExchangeRateDate_Import)
                CacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetExchangeRateDate_Import)

                Dim conn As New DAL.Framework.Connection
                Dim command As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim returnTable As New DataTable

                Dim timeStarted As Long = DateTime.Now.Ticks
                ' SQLParameters builds a new empty list on each read.
                CacheItem.Parameters = CacheItem.SQLParameters

                Try

                    Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn( _
                           Me._appDbCredentials.Server, _
                           Me._appDbCredentials.Database, _
                           Me._appDbCredentials.UserName, _
                           Me._appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    command = New SqlClient.SqlCommand With {
                             .Connection = conn.Conn,
                             .CommandType = CommandType.StoredProcedure,
                             .CommandTimeout = CacheItem.QueryTimeout,
                             .CommandText = CacheItem.ProcName
                            }
                    command.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

                    adapter.SelectCommand = command
                    returnTable.BeginLoadData()
                    adapter.Fill(returnTable)
                    returnTable.EndLoadData()

                    ' For example, 1200 rows with a MaxRows of 1000 keeps the first 1000 and flags
                    ' IsMaxRows.
                    Select Case returnTable.Rows.Count > CacheItem.MaxRows
                        Case True
                            CacheItem.IsMaxRows = True
                            CacheItem.MasterData = returnTable.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable
                        Case Else
                            CacheItem.MasterData = returnTable
                    End Select

                    ' Reached only after a successful fill, so a failed read is never cached.
                    CacheItemList.Add(CacheItem)

                    CacheItem.Finalise(errorInfo, timeStarted)

                Catch ex As SqlClient.SqlException
                    ' Exceptions are recorded on the item rather than rethrown, and the caller
                    ' checks Success.
                    CacheItem.Finalise(errorInfo, timeStarted, , , ex)
                Catch ex As Exception
                    CacheItem.Finalise(errorInfo, timeStarted, , ex)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' Failed reads return here, so the max-rows callback never fires for them.
                If Not CacheItem.Success Then Return CacheItem

            End If

            ' A cache hit also raises this callback if the stored data was truncated.
            If CacheItem.IsMaxRows Then Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
            Return CacheItem

        Finally
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
