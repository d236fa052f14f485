' Loads traffic-light data through a stored procedure and keeps it in a shared list of cache items
' that expire. Get first purges expired entries and then picks the entry with the latest expiry.
' Only if that entry has no data does Get query the database, trim the rows to a limit and add the
' result to the list. Load outcomes go through Finalise, and a failed load is returned early. The
' optional ID is handed to ApplyLinq on the chosen entry.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data
Namespace DAL.Silos.TrafficLight
Public Class API

    ''' <summary>
    ''' The concurrent collection supports TryTake and Add from parallel callers, and it is the only
    ''' state shared between Get calls.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TrafficLight"

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' True only for exactly one match, so a missing ID and a duplicate ID both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal TrafficLightID As Integer? = Nothing) As CacheItem

        ' These procedure settings only matter for a new load, because a cached entry that
        ' survives the purge replaces this item.
        Dim CacheItem As New CacheItem : With CacheItem
            .ProcName = "usp_System_GetTrafficLight"
            .RootName = "TrafficLight"
            .RootDisplayName = "TrafficLight"
        End With

        Dim moduleName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' Purge cached items if expired
            '------------------------------
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Each pass removes one entry and re-adds it only if it has not expired; the loop
                ' bound is read once, so 3 entries with 1 expired leave 2.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Get latest cached item so we can inspect its expiry settings if it exists
            '--------------------------------------------------------------------------
            For Each item As CacheItem In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)
                ' The descending order makes the first item the latest-expiring entry, and Exit
                ' For keeps only that one.
                CacheItem = item
                Exit For
            Next

            ' ReLoad cache if not found
            '--------------------------
            If CacheItem.MasterData Is Nothing Then

                ' Prepare to load cache
                '----------------------
                CacheItem.CacheItemID = DateTime.Now.Ticks
                CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(APIs.TrafficLight)
                CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(APIs.TrafficLight)
                CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(APIs.TrafficLight)

                Dim _conn As New DAL.Framework.Connection
                Dim sqlCmd As SqlClient.SqlCommand
                Dim dataAdapter As New SqlClient.SqlDataAdapter
                Dim dataTable As New DataTable
                ' The timer starts before connecting, so the ticks passed to Finalise include
                ' connection time.
                Dim cacheStartTicks As Long = DateTime.Now.Ticks

                CacheItem.Parameters = CacheItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke

                    ' A failed open becomes an exception carrying the connection error, so the
                    ' general Catch handles it.
                    If Not _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(_conn.ConnectionError)
                    End If
                    
                    ' Prepare Adapter Command
                    '------------------------
                    sqlCmd = New SqlClient.SqlCommand With {
                        .Connection = _conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = CacheItem.QueryTimeout,
                        .CommandText = CacheItem.ProcName
                    }
                    sqlCmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

                    ' Execute
                    '--------    
                    dataAdapter.SelectCommand = sqlCmd
                    dataTable.BeginLoadData()
                    dataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    ' Check if Max Rows exceeded
                    '---------------------------
                    If dataTable.Rows.Count > CacheItem.MaxRows Then
                        ' With MaxRows 100 and 150 rows returned, the flag is set and the first
                        ' 100 rows are kept.
                        CacheItem.IsMaxRows = True
                        ' Take first n Rows
                        dataTable = dataTable.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable
                    End If

                    CacheItem.MasterData = dataTable
                    ' An entry is cached only after Fill succeeds, so failed loads never enter the
                    ' list.
                    CacheItemList.Add(CacheItem)

                    CacheItem.Finalise(moduleName, cacheStartTicks, Nothing, Nothing)

                Catch sqlexception As SqlClient.SqlException
                    ' SqlException goes in the fifth argument, while other exceptions go in the
                    ' fourth.
                    CacheItem.Finalise(moduleName, cacheStartTicks, Nothing, Nothing, sqlexception)
                Catch ex As Exception
                    CacheItem.Finalise(moduleName, cacheStartTicks, Nothing, ex)
                Finally
                    If _conn IsNot Nothing Then _conn.CloseConn()
                    _conn.Dispose()
                    dataAdapter.Dispose()
                End Try

                ' Success is read after Finalise, and a failed item is returned without ApplyLinq.
                If Not CacheItem.Success Then
                    Return CacheItem ' exit
                End If

            End If

            ' This also runs for cache hits, because the flag is stored on the entry.
            If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)

            Dim tmpCacheItem As CacheItem = CacheItem.ApplyLinq(TrafficLightID)

            Return tmpCacheItem

        Finally
            ' The hide hook runs on every exit, including early returns, even though the show hook
            ' runs only when loading.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try

    End Function

End Class
End Namespace
