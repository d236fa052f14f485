' Serves the whole team leave type table from a per-instance in-memory cache. A parameterless
' stored procedure is called only when no unexpired entry is held. Because there are no filters,
' Get drops expired entries and then reuses whichever remaining entry expires last. Every call
' stamps RENNONOR.LastActivityDateTime. The outer Try makes sure the hide-hourglass callback runs
' on each exit, including failures.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TeamLeaveType
    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region "API Basic"
        ''' <summary>
        ''' Holds loaded entries across calls on this instance; expired ones are removed by the
        ''' sweep in Get.
        ''' </summary>
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TeamLeaveType"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry has the ID.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get]() As CacheItem
            'Fast load / refresh version

            Dim Item = New CacheItem
            ' These names apply only when a load is needed; a cache hit replaces Item with the
            ' stored entry.
            Item.ProcName = "usp_GetTeamLeaveType"
            Item.RootName = "TeamLeaveType"
            Item.RootDisplayName = "TeamLeaveType"
            Dim errorMessage As String = Nothing

            ' Stamped on cache hits as well as on loads.
            RENNONOR.LastActivityDateTime = Date.Now

            Try
                'Useful links
                'https://stackoverflow.com/questions/37594544/best-way-for-removing-elements-from-a-blockingcollection-or-referenced-to-it-lis
                'https://www.c-sharpcorner.com/UploadFile/1e5156/using-blockingcollection-in-C-Sharp/

                'Remove all items which have an expired Updated date time
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Each entry is taken once from the front of the FIFO queue and re-added at
                    ' the back only if it is unexpired.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Search registered cached list and obtain the last one
                For Each oItem In CacheItemList.
                    OrderByDescending(
                        Function(cacheEntry)
                            Return cacheEntry.ExpiryDateTime
                        End Function
                    )
                    Item = oItem
                    Exit For
                Next

                'No cache - retrieve data and add to cache list
                If Item.MasterData Is Nothing Then
                    Item.CacheItemID = Date.Now.Ticks
                    ' The timeout, expiry minutes and row cap are looked up by the procedure's
                    ' enum member.
                    Item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTeamLeaveType)
                    Item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTeamLeaveType)
                    Item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTeamLeaveType)

                    Dim oConn As New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim DurationMS As Long = Date.Now.Ticks

                    Item.Parameters = Item.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(oConn.ConnectionError)
                        End If
                        cmd = New SqlCommand With {
                        .Connection = oConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = Item.QueryTimeout,
                        .CommandText = Item.ProcName
                    }
                        ' SQLParameters is empty for this silo, so the procedure is called without
                        ' arguments.
                        cmd.Parameters.AddRange(Item.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'Max rows
                        Dim RowCount = dt.Rows.Count
                        ' Over the cap, IsMaxRows is set and only the first MaxRows rows are
                        ' cached.
                        If RowCount > Item.MaxRows Then
                            Item.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(Item.MaxRows).CopyToDataTable
                        End If

                        Item.MasterData = dt
                        ' Only a successful fill reaches the cache, so after an error the next
                        ' call tries the database again.
                        CacheItemList.Add(Item)

                        Item.Finalise(errorMessage, DurationMS)
                    Catch SQLexc As SqlException
                        Item.Finalise(errorMessage, DurationMS, , , SQLexc)
                    Catch Exc As Exception
                        Item.Finalise(errorMessage, DurationMS, , Exc)
                    Finally
                        oConn?.CloseConn()
                        oConn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load returns without the max-rows callback; the outer Finally still
                    ' hides the hourglass.
                    If Item.Success = False Then
                        Return Item
                    End If
                End If

                'Max rows handling
                If Item.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(Item)
                End If

                Return Item
            Finally
                ' Runs on every exit, whether the data was cached, freshly loaded or failed, or an
                ' exception was thrown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

#Region "API Extended"
#End Region

#Region "Extension cache refresh"
#End Region

    End Class

End Namespace
