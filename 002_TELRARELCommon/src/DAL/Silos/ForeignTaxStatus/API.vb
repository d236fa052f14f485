' Serves foreign tax status rows from an in-memory cache held by each API instance, and runs
' usp_GetForeignTaxStatus only when no cached item can answer. Get purges expired items, then
' picks the newest usable unexpired item. If there is none, it connects with the constructor's
' credentials, fills a DataTable, caps it at the configured row count and caches the result. Hits
' and new loads both end in CacheItem.ApplyLinq, so a successful call returns a fresh item
' filtered to the requested ForeignTaxStatusID.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Data.SqlDbType
Imports TELRAREL.Common.BusinessLayer.Framework
Imports TELRAREL.Common.DAL
Namespace DAL.Silos.ForeignTaxStatus
Public Class API

    ''' <summary>
    ''' Connection details for every cache-miss query, fixed at construction.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by all calls on this instance. The default BlockingCollection backing is a FIFO
    ''' queue, so taking from the front and re-adding at the back visits each item once.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of DAL.Silos.ForeignTaxStatus.CacheItem)
    Friend Property CacheName As String = "ForeignTaxStatus"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only for exactly one cached item with this ID; no match and duplicate matches
            ' both return False. As the default property, it is read as api(id).
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Nothing requests every row, and a value restricts the result to that ID. The returned item
    ''' reports the requested ID rather than the cached load ID.
    ''' </summary>
    Public Function [Get](Optional ByVal ForeignTaxStatusID As Nullable(Of Integer) = Nothing _
          ) As DAL.Silos.ForeignTaxStatus.CacheItem
        Dim RC As New DAL.Silos.ForeignTaxStatus.CacheItem(ForeignTaxStatusID) With {
            .ProcName = "usp_GetForeignTaxStatus",
            .RootName = "ForeignTaxStatus",
            .RootDisplayName = "ForeignTaxStatus"
        }
        Dim App As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            'Remove Expired Cache
            For n = 1 To CacheItemList.Count
                ' Each pass takes one item and re-adds it only if it has not expired. The loop
                ' bound is read once, so each original item is checked once.
                Dim taken As DAL.Silos.ForeignTaxStatus.CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Get Latest Cache Item
            For Each CacheItem In (From item In CacheItemList Where item.ExpiryDateTime > Date.Now Order By item.ExpiryDateTime Descending)
                ' The search also skips items that expired after the purge loop ran. A capped item
                ' keeps only the first MaxRows rows, so it is reused only when ExactMatch pairs
                ' its load ID with the request.
                If CacheItem.IsMaxRows Then 'max row breach cache profile doesn't need the FK for rootid
                    If GeneralHelpers.ExactMatch(CacheItem.ForeignTaxStatusID, ForeignTaxStatusID) Then
                        RC = CacheItem
                        Exit For
                    End If
                Else
                    ' An uncapped item loaded with no ID holds the full table and can answer any
                    ' ID, because ApplyLinq narrows it afterwards.
                    If Not CacheItem.ForeignTaxStatusID.HasValue OrElse GeneralHelpers.ExactMatch(CacheItem.ForeignTaxStatusID, ForeignTaxStatusID) Then
                        RC = CacheItem
                        Exit For
                    End If
                End If
            Next

            ' If MasterData is Nothing, nothing in the cache matched and RC is the new item. A hit
            ' goes straight to the row-cap handler and filtering.
            If RC.MasterData Is Nothing Then
                ' The load time in ticks becomes the key that CacheExists checks.
                RC.CacheItemID = Date.Now.Ticks
                RC.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetForeignTaxStatus)
                RC.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetForeignTaxStatus)
                RC.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetForeignTaxStatus)

                Dim Cn As New Connection
                Dim Cmd As SqlCommand
                Dim Da As New SqlDataAdapter
                Dim Dt As New DataTable
                Dim xId As Long = Date.Now.Ticks
                RC.Parameters = RC.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not Cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(Cn.ConnectionError)
                    End If
                    Cmd = New SqlCommand With {
                        .Connection = Cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RC.QueryTimeout,
                        .CommandText = RC.ProcName
                    }
                    ' SQLParameters creates a new list on each read, so the command holds a list
                    ' separate from the one assigned to Parameters.
                    Cmd.Parameters.AddRange(RC.SQLParameters.ToArray)

                    Da.SelectCommand = Cmd

                    ' Fill runs with notifications, index maintenance and constraint checks
                    ' suspended until EndLoadData.
                    Dt.BeginLoadData()
                    Da.Fill(Dt)

                    Dt.EndLoadData()

                    ' For example, MaxRows 200 with 350 rows fetched keeps the first 200 and sets
                    ' IsMaxRows. A MaxRows with no value makes the lifted comparison Nothing,
                    ' which If treats as False.
                    If Dt.Rows.Count > RC.MaxRows Then
                        RC.IsMaxRows = True
                        Dt = Dt.AsEnumerable.Take(RC.MaxRows.Value).CopyToDataTable
                    End If

                    RC.MasterData = Dt

                    ' Reached only after the fill and the row cap succeeded, so failed loads
                    ' earlier in the Try are never cached.
                    CacheItemList.Add(RC)

                    RC.Finalise(App, xId, Nothing, Nothing, Nothing, False)

                Catch Ex As SqlException
                    ' SqlException is passed to Finalise as the fifth argument, and any other
                    ' exception as the fourth.
                    RC.Finalise(App, xId, Nothing, Nothing, Ex, False)

                Catch Ex As Exception
                    RC.Finalise(App, xId, Nothing, Ex, Nothing, False)

                Finally
                    ' Runs on both success and failure, so the connection and the adapter are
                    ' released on every path.
                    Cn?.CloseConn()
                    Cn.Dispose()
                    Da.Dispose()
                End Try

                ' On failure the unfiltered item is returned with its error state, and the outer
                ' Finally still hides the hourglass.
                If Not RC.Success Then
                    Return RC
                End If
            End If

            ' Fires for cached and newly loaded items alike whenever the rows were capped.
            If RC.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(RC)

            Return RC.ApplyLinq(ForeignTaxStatusID)

        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
