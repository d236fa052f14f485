' Reads team leave allowances through a cache keyed by DBUserID and TeamLeaveID, and saves
' allowance changes through a stored procedure. Get drops expired entries, reuses the freshest
' entry whose keys fit the request, and otherwise runs usp_GetTeamLeaveAllowance, caps the table
' at the configured row limit and caches it. Successful Get results pass through ApplyLinq, which
' copies the rows matching TeamLeaveID into a new item. Save runs usp_SaveTeamLeaveAllowance,
' reads back the id and then empties the shared cache through CacheExpiry, whatever the outcome.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TeamLeaveAllowance
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' CacheExpiry empties the list held by RENNONOR.DataLayer.TeamLeaveAllowance, so entries here
    ''' are dropped after a save only when this instance is that one.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TeamLeaveAllowance"


    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional DBUserID As Integer? = Nothing, Optional TeamLeaveID As Integer? = Nothing) As CacheItem

        Dim CachedResult As New CacheItem(DBUserID, TeamLeaveID)
        CachedResult.ProcName = "usp_GetTeamLeaveAllowance"
        CachedResult.RootName = "TeamLeaveAllowance"
        CachedResult.RootDisplayName = "TeamLeaveAllowance"
        Dim errMessage As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'First things first, flush away any expired Cache items
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' The For bound is read once, so each entry present at the start is taken once and
                ' put back only while unexpired: four entries with two expired leave two, still in
                ' their former order.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' First check for an unexpired Master Data table
            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' A truncated table may lack rows the request needs, so such an entry is reused
                ' only on an exact match of both keys.
                If item.IsMaxRows Then
                    'Look for a match on ID
                    If Not GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) OrElse
                        Not GeneralHelpers.ExactMatch(item.TeamLeaveID, TeamLeaveID) Then
                        Continue For
                    End If
                    CachedResult = item
                    Exit For
                End If

                'If we reach here then we should be looking for a matching row on pk in the master data. (NB ExactMatch takes into account unspecified ids (=-1)
                'and Nothing values.
                If GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) AndAlso
                    (item.TeamLeaveID Is Nothing OrElse
                     GeneralHelpers.ExactMatch(item.TeamLeaveID, TeamLeaveID)) Then
                    ' A whole table loaded without TeamLeaveID holds every row for its DBUserID,
                    ' so it answers a request for any TeamLeaveID; ApplyLinq narrows the rows on
                    ' return, while an entry loaded with a TeamLeaveID only matches that same id.
                    CachedResult = item
                    Exit For
                End If
            Next

            If CachedResult.MasterData Is Nothing Then

                CachedResult.CacheItemID = DateTime.Now.Ticks
                CachedResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTeamLeaveAllowance)
                CachedResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTeamLeaveAllowance)
                CachedResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTeamLeaveAllowance)

                Dim conn As New Connection, cmd As SqlCommand, da As New SqlDataAdapter, dt As New DataTable
                Dim query_start_time As Long = DateTime.Now.Ticks
                ' SQLParameters builds new SqlParameter objects on each read, so the stored set
                ' and the set added to the command are distinct, as one SqlParameter cannot belong
                ' to two collections.
                CachedResult.Parameters = CachedResult.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke
                    If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = CachedResult.QueryTimeout,
                        .CommandText = CachedResult.ProcName
                                                        }

                    cmd.Parameters.AddRange(CachedResult.SQLParameters.ToArray)

                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    'Get the maxrow count if appropriate for this region
                    If dt.Rows.Count > CachedResult.MaxRows Then
                        ' With MaxRows 200 and 250 rows returned, the first 200 are kept and
                        ' IsMaxRows is set; exactly 200 rows leave it unflagged.
                        CachedResult.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(CachedResult.MaxRows).CopyToDataTable
                    End If

                    CachedResult.MasterData = dt

                    'Add the cache entry
                    CacheItemList.Add(CachedResult)
                    ' The Add comes after Fill and trimming, so a failure in opening, filling or
                    ' trimming leaves nothing cached.
                    CachedResult.Finalise(errMessage, query_start_time)

                Catch sqlEx As SqlException
                    CachedResult.Finalise(errMessage, query_start_time, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    CachedResult.Finalise(errMessage, query_start_time, Nothing, ex)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed load returns its unfiltered item without the max-rows hook or
                ' ApplyLinq.
                If Not CachedResult.Success Then Return CachedResult

            End If
            If CachedResult.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CachedResult)
            ' ApplyLinq returns a new CacheItem with the requested TeamLeaveID and only its rows,
            ' every row when TeamLeaveID is Nothing, or an empty clone of the table when none
            ' match, so the cached entry keeps its full data.
            Return CachedResult.ApplyLinq(TeamLeaveID)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

    ''' <summary>
    ''' Writes both allowance figures for one TeamLeaveAllowanceID and returns a ProcResult whose
    ''' ReturnValue is the id the proc sends back, or a failed result when the call throws.
    ''' </summary>
    Public Function Save(LeaveAllowance As Integer?, SickLeaveAllowance As Integer?, TeamLeaveAllowanceID As Integer?) As ProcResult
        Dim ParametersOut As New List(Of SqlParameter)
        Dim ErrMessage As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            ParametersOut.Add(ParameterHelper.CreateParameter("LeaveAllowance", SqlDbType.Int, ParameterDirection.Input, LeaveAllowance))
            ParametersOut.Add(ParameterHelper.CreateParameter("SickLeaveAllowance", SqlDbType.Int, ParameterDirection.Input, SickLeaveAllowance))
            ' InputOutput, so the proc can send an id back through it; the value is read after
            ' ExecuteNonQuery.
            ParametersOut.Add(ParameterHelper.CreateParameter("TeamLeaveAllowanceID", SqlDbType.Int, ParameterDirection.InputOutput, TeamLeaveAllowanceID))

            Dim pr As New ProcResult() With {
                .ProcName = "usp_SaveTeamLeaveAllowance",
                .RootName = "TeamLeaveAllowance",
                .Parameters = ParametersOut,
                .ProcType = Constants.Enums.ProcType.SAVE
            }

            ' Shown before the connection opens; the outer Finally hides it even when opening
            ' fails.
            RENNONOR.ShowDALHourGlass?.Invoke

            Dim conn As New Connection, cmd As SqlCommand
            Dim query_start_time As Long = DateTime.Now.Ticks
            Try

                If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTeamLeaveAllowance),
                    .CommandText = pr.ProcName
                }

                cmd.Parameters.AddRange(ParametersOut.ToArray)

                cmd.ExecuteNonQuery()

                ' A DBNull output means the proc returned no id; throwing sends this into the
                ' general Catch, so the ProcResult is finalised as a failure.
                If cmd.Parameters("@TeamLeaveAllowanceID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for TeamLeaveAllowanceID")
                Else
                    pr.ReturnValue = cmd.Parameters("@TeamLeaveAllowanceID").Value
                End If

                pr.Finalise(ErrMessage, query_start_time)

            Catch sqlEx As SqlException
                pr.Finalise(ErrMessage, query_start_time, Nothing, Nothing, sqlEx)
            Catch ex As Exception
                pr.Finalise(ErrMessage, query_start_time, Nothing, ex)
            Finally
                ' Runs whether the save succeeded or failed, so the next Get reloads allowances
                ' from the database.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            Return pr

        Finally
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

End Class
End Namespace
