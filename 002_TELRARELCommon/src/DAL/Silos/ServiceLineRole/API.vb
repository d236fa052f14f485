' Reads and saves service line roles through the usp_GetServiceLineRole and
' usp_SaveServiceLineRole stored procedures, caching read results by ServiceLineID and TeamRoleID.
' Get drops expired cache items and looks for a cached item whose data can answer the requested
' IDs. It loads from the database only when no cached item fits, and unless the load failed it
' returns the item narrowed by ApplyLinq. Save runs its procedure with RoleKPIDays and
' ServiceLineRoleID, returns the written-back ID in a ProcResult, and then calls
' CacheExpiry.ExpireSaveRelatedCache whether or not the save worked.
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Interfaces
Imports SqlClient = Microsoft.Data.SqlClient
Imports Microsoft.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.ServiceLineRole
    '******************************************************************************************************************************
    '***** REQUIRED
    '*****
    '***** Validates the presence of the primary base object, initialises timers, establishes a connection and runs the stored proc
    '*****
    '******************************************************************************************************************************

    ''' <summary>
    '''     All exposed methods return the base cacheItem object
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Every Get call sweeps this list and adds to it, so its contents last for the life of
        ''' this API instance.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ServiceLineRole"
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                            Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Both IDs are optional and are passed to the CacheItem constructor, the cache match and
        ''' the final ApplyLinq call.
        ''' </summary>
        Public Function [Get](Optional ServiceLineID As Integer? = Nothing, Optional TeamRoleID As Integer? = Nothing) As CacheItem 
            Dim waiting As New CacheItem(ServiceLineID, TeamRoleID) With {.ProcName = "usp_GetServiceLineRole", .RootName = "ServiceLineRole", .RootDisplayName = "ServiceLineRole"}
            Dim performAs As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                'Remove all expired items from cache
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                'Get the most recent cache item
                For Each item In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)
                    ' A truncated item holds only its first MaxRows rows, so it is reused only
                    ' when both IDs match the request exactly.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.ServiceLineID, ServiceLineID) AndAlso GeneralHelpers.ExactMatch(item.TeamRoleID, TeamRoleID) Then
                            waiting = item
                            Exit For
                        End If
                    ElseIf Not item.ServiceLineID.HasValue OrElse GeneralHelpers.ExactMatch(item.ServiceLineID, ServiceLineID) Then
                        If Not item.TeamRoleID.HasValue OrElse GeneralHelpers.ExactMatch(item.TeamRoleID, TeamRoleID) Then
                            waiting = item
                            Exit For
                        End If
                    End If
                Next

                If waiting.MasterData Is Nothing Then

                    ' A new item gets the current tick count as its CacheItemID, and takes its
                    ' timeout, expiry and row limit from the settings for usp_GetServiceLineRole.
                    waiting.CacheItemID = Date.Now.Ticks
                    waiting.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetServiceLineRole)
                    waiting.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetServiceLineRole)
                    waiting.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetServiceLineRole)

                    Dim conn As New DAL.Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim dtStart = Date.Now.Ticks

                    waiting.Parameters = waiting.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = waiting.QueryTimeout, .CommandText = waiting.ProcName}
                        cmd.Parameters.AddRange(waiting.SQLParameters.ToArray())

                        da.SelectCommand = cmd
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        'Check for excessive rows & truncate if required
                        Dim rowCount As Integer = dt.Rows.Count
                        ' With MaxRows 200 and 350 rows read, only the first 200 rows are kept.
                        ' IsMaxRows then marks the item, so later calls reuse it only for
                        ' identical IDs.
                        If rowCount > waiting.MaxRows Then
                            waiting.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(CInt(waiting.MaxRows)).CopyToDataTable
                        End If

                        'Finalise
                        waiting.MasterData = dt
                        ' Only a successful fill reaches this Add, so failed loads stay out of the
                        ' cache.
                        CacheItemList.Add(waiting)
                        waiting.Finalise(performAs, dtStart, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        waiting.Finalise(performAs, dtStart, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        waiting.Finalise(performAs, dtStart, Nothing, ex, Nothing, False)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try
                    ' A failed item is returned as it is, without the max-rows handler or
                    ' ApplyLinq.
                    If Not waiting.Success Then Return waiting
                End If

                If waiting.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(waiting)
                ' Cached and freshly loaded items are both narrowed to the requested IDs before
                ' being returned.
                Return waiting.ApplyLinq(ServiceLineID, TeamRoleID)
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function        
        
        Public Function Save(RoleKPIDays As Integer?, ServiceLineRoleID As Integer?) As ProcResult 
            Dim paramList As New List(Of SqlClient.SqlParameter)
            Dim performAs As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                paramList.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("RoleKPIDays", SqlDbType.Int, ParameterDirection.Input, RoleKPIDays))
                ' InputOutput lets the procedure write the ID back into the same parameter, which
                ' is read after ExecuteNonQuery.
                paramList.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ServiceLineRoleID", SqlDbType.Int, ParameterDirection.InputOutput, ServiceLineRoleID))

                ' Assigning to Save sets the function's return value. The ProcResult is built
                ' before connecting, so later failures are recorded on it through Finalise.
                Save = New ProcResult With {.ProcName = "usp_SaveServiceLineRole", .RootName = "ServiceLineRole", .Parameters = paramList, .ProcType = ProcType.SAVE}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim dtStart = Date.Now.Ticks

                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveServiceLineRole), .CommandText = Save.ProcName}
                    cmd.Parameters.AddRange(paramList.ToArray())
                    cmd.ExecuteNonQuery()
                    ' The output is looked up by its @-prefixed name. A DBNull there becomes an
                    ' exception, so it takes the general-exception Finalise path.
                    If cmd.Parameters("@ServiceLineRoleID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ServiceLineRoleID")
                    Save.ReturnValue = DirectCast(cmd.Parameters("@ServiceLineRoleID").Value, Integer?)
                    Save.Finalise(performAs, dtStart, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    Save.Finalise(performAs, dtStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    Save.Finalise(performAs, dtStart, Nothing, ex, Nothing, False)
                Finally
                    ' Because this sits in the Finally, ExpireSaveRelatedCache is called after
                    ' failed saves as well as successful ones.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try
            Finally
                ' Hides the hourglass on every exit, including when building the parameters throws
                ' before the hourglass was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function


    End Class

End Namespace
