' Fetches report rows for one tax return by running a stored procedure, and caches each result in
' this API instance. Get first drops expired cache entries, then looks for a cached item whose
' TaxReturnID matches exactly, newest expiry first. On a miss it reads the timeout, expiry minutes
' and row cap from the data layer, fills a DataTable, trims it to the cap and adds the item to the
' cache. The shared RENNONOR hooks show and hide a busy indicator and are told about trimmed
' results.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Collections.Concurrent
Imports System.Linq

Namespace DAL.Silos.TaxReturn_FrontloadChecklistReport

    Public Class API

        ''' <summary>
        ''' Used to open a new connection on every cache miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' A thread-safe bag of fetched items. The purge in Get takes each item out and adds it
        ''' back, so the order of items is not kept.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_FrontloadChecklistReport"

        ''' <summary>
        ''' Default property, so api(id) works. It is True only when exactly one cached item has
        ''' that CacheItemID; none or duplicates give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A Nothing TaxReturnID is sent to the procedure as the parameter value and is looked up
        ''' in the cache like any other key.
        ''' </summary>
        Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem

            Dim ReturnItem As New CacheItem(TaxReturnID)
            ReturnItem.ProcName = "usp_GetTaxReturn_FrontloadChecklistReport"
            ReturnItem.RootName = "TaxReturn_FrontloadChecklistReport"
            ReturnItem.RootDisplayName = "TaxReturn_FrontloadChecklistReport"

            Dim LogItem As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Count is read once, so each item present at the start is taken once. Unexpired
                ' items go back in and expired ones are dropped. For example, with 3 items of
                ' which 1 has expired, 2 remain.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Newest expiry first, so when several items share a key the most recent fetch
                ' wins.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A trimmed item is reused only on an exact TaxReturnID match; otherwise the
                    ' search moves on to older items.
                    If cachedItem.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                            Continue For
                        Else
                            ReturnItem = cachedItem
                            Exit For
                        End If
                    End If
                    If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        ReturnItem = cachedItem
                        Exit For
                    End If
                Next

                ' MasterData is still Nothing only when no cached item was picked, because the
                ' fresh item has not been filled yet.
                If ReturnItem.MasterData Is Nothing Then

                    ' Ticks make a time-based id, which CacheExists looks up.
                    ReturnItem.CacheItemID = DateTime.Now.Ticks

                    ReturnItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_FrontloadChecklistReport)
                    ReturnItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_FrontloadChecklistReport)
                    ReturnItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_FrontloadChecklistReport)

                    Dim Conn As New Connection
                    Dim Cmd As SqlCommand
                    Dim Adpt As New SqlDataAdapter
                    Dim DT As New DataTable
                    Dim StartTicks As Long = DateTime.Now.Ticks

                    ' SQLParameters builds new objects on each read, so this list is separate from
                    ' the one attached to the command below.
                    ReturnItem.Parameters = ReturnItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' On failure the connection's error text is thrown, caught by the general
                        ' handler below and passed to Finalise.
                        If Not Conn.OpenConn(_appDbCredentials.Server,
                                              _appDbCredentials.Database,
                                              _appDbCredentials.UserName,
                                              _appDbCredentials.Password) Then
                            Throw New Exception(Conn.ConnectionError)
                        End If

                        Cmd = New SqlCommand With {
                              .Connection = Conn.Conn,
                              .CommandType = CommandType.StoredProcedure,
                              .CommandTimeout = ReturnItem.QueryTimeout,
                              .CommandText = ReturnItem.ProcName
                        }
                        Cmd.Parameters.AddRange(ReturnItem.SQLParameters.ToArray)
                        Adpt.SelectCommand = Cmd
                        ' BeginLoadData pauses constraint and index upkeep while Fill loads rows.
                        DT.BeginLoadData()
                        Adpt.Fill(DT)
                        DT.EndLoadData()

                        Dim recordCount As Integer = DT.Rows.Count
                        ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and the
                        ' first 500 rows are kept. If MaxRows is Nothing, the comparison gives
                        ' Nothing, which If treats as False, so nothing is trimmed.
                        If recordCount > ReturnItem.MaxRows Then
                            ReturnItem.IsMaxRows = True
                            DT = DT.AsEnumerable.Take(ReturnItem.MaxRows.Value).CopyToDataTable
                        End If

                        ReturnItem.MasterData = DT

                        ' Only a fill that got this far is cached; the exception paths below never
                        ' add the item.
                        CacheItemList.Add(ReturnItem)

                        ReturnItem.Finalise(LogItem, StartTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SQL errors and other errors go to different Finalise arguments.
                        ReturnItem.Finalise(LogItem, StartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        ReturnItem.Finalise(LogItem, StartTicks, Nothing, ex, Nothing, False)
                    Finally
                        If Conn IsNot Nothing Then Conn.CloseConn()
                        Conn.Dispose()
                        Adpt.Dispose()
                    End Try

                    ' Returning here skips the max-rows hook, but the outer Finally still hides
                    ' the indicator.
                    If Not ReturnItem.Success Then Return ReturnItem

                End If

                ' Fires for fresh and cached trimmed items alike.
                If ReturnItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(ReturnItem)
                End If

                Return ReturnItem

            Finally
                ' Runs on every exit, including the early return. The indicator is shown only on a
                ' cache miss but is always hidden.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

End Namespace
