' Serves the non-US stock-option list for a tax return from an in-memory cache, and loads it from
' a stored procedure on a miss. Get first drops expired entries. It then looks for a surviving
' entry whose TaxReturnID matches exactly, trying the latest expiry first. If none is found, it
' opens a connection, fills a DataTable, caps it at MaxRows, adds it to CacheItemList and
' finalises the outcome. A hide-hourglass callback runs in the outer Finally on every exit path.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.TaxEmploymentStockOption_NonUSList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Holds the cached entries for this API instance across calls. BlockingCollection lets
    ''' concurrent callers take and add without extra locking.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxEmploymentStockOption_NonUSList"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry carries the ID, so two entries created in the same
            ' tick would report False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem

        Dim result = New CacheItem(TaxReturnID) With {
            .ProcName = "usp_GetTaxEmploymentStockOption_NonUSList",
            .RootName = "TaxEmploymentStockOption_NonUSList",
            .RootDisplayName = "TaxEmploymentStockOption_NonUSList"
        }

        Dim currentUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' The loop runs once per entry counted at the start. Each pass removes one entry and
            ' puts it back only if it has not expired. For example, with three entries and one
            ' expired, two remain.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Searching in descending expiry order makes the most recently loaded matching entry
            ' win when several match.
            For Each item In CacheItemList.OrderByDescending(Function(c) c.ExpiryDateTime)
                If item.IsMaxRows Then
                    If Not ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For
                    result = item
                    Exit For
                End If
                If ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    result = item
                    Exit For
                End If
            Next

            ' A fresh item has no MasterData, so Nothing here means no cached entry was selected.
            If result.MasterData Is Nothing Then

                ' Ticks give a per-load ID, which CacheExists looks up.
                result.CacheItemID = DateTime.Now.Ticks
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcNames.usp_GetTaxEmploymentStockOption_NonUSList)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(ProcNames.usp_GetTaxEmploymentStockOption_NonUSList)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(ProcNames.usp_GetTaxEmploymentStockOption_NonUSList)

                Dim Connection As New Framework.Connection
                Dim SqlCmd As SqlCommand
                Dim sqlDA As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                ' Parameters gets its own list, and the command gets another fresh one below,
                ' because a SqlParameter can belong to only one parameter collection.
                result.Parameters = result.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(Connection.ConnectionError)
                    End If

                    SqlCmd = New SqlCommand() With {
                        .Connection = Connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                    }
                    SqlCmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    sqlDA.SelectCommand = SqlCmd
                    ' BeginLoadData turns off notifications and index upkeep while Fill loads
                    ' rows, and EndLoadData turns them back on.
                    dt.BeginLoadData()
                    sqlDA.Fill(dt)
                    dt.EndLoadData()

                    Dim masterDataRowCount = dt.Rows.Count
                    ' For example, with MaxRows 500 and 620 rows returned, the first 500 rows are
                    ' kept and IsMaxRows is set. If MaxRows is 0, Take yields nothing and
                    ' CopyToDataTable throws, which the general Catch records.
                    If masterDataRowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If
                    result.MasterData = dt

                    ' The entry is added only after a successful fill, so a load that throws never
                    ' enters the cache.
                    CacheItemList.Add(result)
                    result.Finalise(currentUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException

                    ' SQL errors and other errors go to different Finalise arguments, so the two
                    ' kinds are recorded separately.
                    result.Finalise(currentUserName, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    result.Finalise(currentUserName, startTicks, Nothing, ex, Nothing, False)

                Finally

                    ' Closing and disposing here runs whether the load succeeded or threw.
                    If Connection IsNot Nothing Then

                        Connection.CloseConn()

                    End If

                    Connection.Dispose()
                    sqlDA.Dispose()

                End Try

                ' On failure the result is returned at once, without the max-rows callback.
                If Not result.Success Then
                    Return result
                End If

            End If

            ' This runs for cache hits too, so a truncated cached entry reports max-rows on each
            ' reuse.
            If result.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            End If

            Return result

        Finally

            ' This runs on hits as well, even though the show callback is invoked only on a miss.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function
End Class
End Namespace
