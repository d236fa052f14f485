' Fetches one stored procedure's rows for a tax return and keeps each fetched table in an
' in-memory list, so repeat requests for the same TaxReturnID skip the database. Get first drops
' expired items from that list, then looks for a live item whose TaxReturnID matches. Only on a
' miss does it open a connection, run the procedure with the item's parameters, cap the rows at
' the configured limit and add the item to the shared list. Connection and query errors are
' recorded on the returned item through Finalise instead of being thrown. The DAL hourglass hooks
' are shown during the fetch and hidden on every exit from Get.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports C = TELRAREL.Common
Imports D = TELRAREL.Common.DAL
Imports F = TELRAREL.Common.DAL.Framework
Imports H = TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxExpense_FEIEList
Public Class API
    Private ReadOnly _appDbCredentials As F.AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance: Get appends an item only after a successful fill,
    ''' and removes items whose ExpiryDateTime has passed.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxExpense_FEIEList"

    Public Sub New(ByVal appDbCredentials As F.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so both no match and duplicate IDs give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem
        Dim MyCacheItem = New CacheItem(TaxReturnID)
        MyCacheItem.ProcName = "usp_GetTaxExpense_FEIEList"
        MyCacheItem.RootName = "TaxExpense_FEIEList"
        MyCacheItem.RootDisplayName = "TaxExpense_FEIEList"

        Dim ProxyEmailAddress As String = Nothing
        H.RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' Count is read once, and each item is taken out and put back only if still unexpired,
            ' so one full pass leaves only live items; for example, 3 items with one expired
            ' leaves 2.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Newest expiry comes first, so among duplicates the most recent matching item wins;
            ' both branches take the first item whose TaxReturnID matches, and IsMaxRows items are
            ' simply skipped when they do not match.
            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                If item.IsMaxRows Then
                    If H.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        MyCacheItem = item
                        Exit For
                    Else
                        Continue For
                    End If
                ElseIf H.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    MyCacheItem = item
                    Exit For
                End If
            Next

            ' MasterData is still Nothing only when no cached item was picked, and the new item
            ' gets its ID from the current tick count and its limits from per-procedure settings.
            If MyCacheItem.MasterData Is Nothing Then
                MyCacheItem.CacheItemID = DateTime.Now.Ticks
                MyCacheItem.QueryTimeout = H.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxExpense_FEIEList)
                MyCacheItem.CacheExpiryMins = H.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxExpense_FEIEList)
                MyCacheItem.MaxRows = H.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxExpense_FEIEList)

                Dim DbConn = New F.Connection
                Dim SqlCmd As SqlCommand
                Dim SqlDataAdapt = New SqlDataAdapter
                Dim DatTab = New DataTable
                Dim Start As Long = DateTime.Now.Ticks
                MyCacheItem.Parameters = MyCacheItem.SQLParameters

                Try
                    H.RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception so that it reaches the catch
                    ' blocks and is recorded by Finalise like any other error.
                    If Not DbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _
                        _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(DbConn.ConnectionError)
                    End If

                    SqlCmd = New SqlCommand With {
                        .Connection = DbConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = MyCacheItem.QueryTimeout,
                        .CommandText = MyCacheItem.ProcName
                    }
                    SqlCmd.Parameters.AddRange(MyCacheItem.SQLParameters.ToArray)

                    SqlDataAdapt.SelectCommand = SqlCmd
                    DatTab.BeginLoadData()
                    SqlDataAdapt.Fill(DatTab)
                    DatTab.EndLoadData()

                    ' With MaxRows 500 and 520 rows returned, only the first 500 are kept and the
                    ' item is flagged; if MaxRows is Nothing, the comparison is Nothing and no
                    ' trimming happens.
                    If DatTab.Rows.Count > MyCacheItem.MaxRows Then
                        MyCacheItem.IsMaxRows = True
                        DatTab = DatTab.AsEnumerable.Take(MyCacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    MyCacheItem.MasterData = DatTab
                    ' The item enters the cache only here, after a successful fill, so a failed
                    ' fetch never leaves an entry behind.
                    CacheItemList.Add(MyCacheItem)
                    MyCacheItem.Finalise(ProxyEmailAddress, Start)
                Catch SqlEx As SqlException
                    MyCacheItem.Finalise(ProxyEmailAddress, Start, Nothing, Nothing, SqlEx)
                Catch Ex As Exception
                    MyCacheItem.Finalise(ProxyEmailAddress, Start, Nothing, Ex, Nothing)
                Finally
                    If DbConn IsNot Nothing Then
                        DbConn.CloseConn()
                    End If
                    DbConn.Dispose()
                    SqlDataAdapt.Dispose()
                End Try

                ' A failed item is returned with its error details and skips the max-rows handler.
                If Not MyCacheItem.Success Then
                    Return MyCacheItem
                End If
            End If

            ' Runs for cache hits as well as fresh fetches, so callers are told of truncated data
            ' every time it is served.
            If MyCacheItem.IsMaxRows Then
                H.RENNONOR.HandleDALIsMaxRows?.Invoke(MyCacheItem)
            End If

            Return MyCacheItem
        Finally
            H.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
