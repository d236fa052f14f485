' Reads, saves and deletes project type efficiency rows through stored procedures, and keeps read
' results in an in-memory cache held in CacheItemList. Get first drops expired cache entries, then
' reuses the matching entry with the latest expiry, or else fetches from the database, trims the
' rows to the configured cap and caches the result. Save and Delete run their procedures directly
' and then clear the caches reached through RENNONOR.DataLayer, whatever the outcome. Get, Save
' and Delete each record the activity time and bracket their work with the hourglass callbacks,
' with hiding done in an outer Finally.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.ProjectTypeEfficiency
    Public Class API

        ''' <summary>
        ''' Used to open a new connection on each database call; no connection is kept between
        ''' calls.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' A BlockingCollection, so Get can take and re-add items while pruning; CacheExpiry clears
        ''' it wholesale after saves and deletes.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "ProjectTypeEfficiency"

        ''' <summary>
        ''' True only when exactly one cached item carries this ID. IDs are taken from
        ''' Date.Now.Ticks when a fetch starts, so the count is normally 0 or 1.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A Nothing ProjectTypeID is a key of its own, matched through ExactMatch. On a cache hit
        ''' the cached instance itself is returned, so callers share that object.
        ''' </summary>
        Public Function [Get](Optional ProjectTypeID As Int32? = Nothing) As CacheItem
            ' Starts as a new item keyed on the requested ID and is replaced only when a cached
            ' match is found.
            Dim result As New CacheItem(ProjectTypeID)
            result.ProcName = "usp_GetProjectTypeEfficiency"
            result.RootName = "ProjectTypeEfficiency"
            result.RootDisplayName = "ProjectTypeEfficiency"
            Dim clientName As String = Nothing

            TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' Prunes expired entries. The upper bound is read once, and BlockingCollection is
                ' backed by a FIFO queue by default, so each original item is taken once and put
                ' back at the tail only if it has not expired. For example, 3 items with one
                ' expired leaves 2.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Newest expiry first, so when several entries match the same ID, the one fetched
                ' last wins.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci As CacheItem) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.ProjectTypeID, ProjectTypeID) Then
                            result = item
                            Exit For
                        End If
                    Else
                        If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.ProjectTypeID, ProjectTypeID) Then
                            result = item
                            Exit For
                        End If
                    End If
                Next

                ' No usable cache entry, so fetch from the database using the per-query timeout,
                ' cache lifetime and row cap from DataLayer.
                If result.MasterData Is Nothing Then
                    ' Tick-based ID (100-nanosecond units), which CacheExists later looks up.
                    result.CacheItemID = Date.Now.Ticks
                    result.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(DBQuery.usp_GetProjectTypeEfficiency)
                    result.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(DBQuery.usp_GetProjectTypeEfficiency)
                    result.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(DBQuery.usp_GetProjectTypeEfficiency)

                    Dim conn As New Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Int64 = Date.Now.Ticks

                    result.Parameters = result.SQLParameters

                    Try
                        TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception carrying the connection's error text,
                        ' so it reaches Finalise like any other failure.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlClient.SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = result.QueryTimeout,
                                .CommandText = result.ProcName
                        }

                        ' The command gets a freshly built list from SQLParameters rather than the
                        ' one kept in result.Parameters; a SqlParameter can belong to only one
                        ' collection.
                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                        da.SelectCommand = cmd

                        ' Suspends notifications, index maintenance and constraints while Fill
                        ' loads the rows.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Rows beyond MaxRows are cut off and the item is flagged. For example,
                        ' MaxRows 1000 with 1200 rows returned keeps the first 1000 rows and sets
                        ' IsMaxRows to True.
                        If dt.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If

                        result.MasterData = dt
                        ' Only a successful fetch is cached. Any exception skips this Add, so the
                        ' next Get tries the database again.
                        CacheItemList.Add(result)

                        ' Finalise takes a general exception and a SqlException in separate
                        ' argument slots.
                        result.Finalise(clientName, startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlClient.SqlException
                        result.Finalise(clientName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(clientName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' Connection and adapter are released whether the fetch succeeded or not.
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed fetch returns at once and skips the max-rows handler.
                    If Not (result.Success) Then
                        Return result
                    End If
                End If

                ' Fires for fresh and cached truncated results alike, since the cached item keeps
                ' its flag.
                If result.IsMaxRows Then
                    TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If
                Return result

            Finally
                ' Runs on every exit from Get, whichever path was taken.
                TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Runs the save procedure with all five values. The value the procedure writes back into
        ''' ProjectTypeEfficiencyID becomes ReturnValue.
        ''' </summary>
        Public Function Save(EfficiencyHours As Decimal?, ProjectComplexityID As Int32?, ProjectTypeEfficiencyID As Int32?, ProjectTypeID As Int32?, TeamRoleID As Int32?) As ProcResult
            Dim sqlParams As New List(Of SqlClient.SqlParameter)
            Dim clientName As String = Nothing

            TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("EfficiencyHours", SqlDbType.Decimal, ParameterDirection.Input, EfficiencyHours))
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityID))
                ' InputOutput, so the procedure can return the row's ID through the same
                ' parameter.
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("ProjectTypeEfficiencyID", SqlDbType.Int, ParameterDirection.InputOutput, ProjectTypeEfficiencyID))
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID))
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("TeamRoleID", SqlDbType.Int, ParameterDirection.Input, TeamRoleID))

                Dim result As New ProcResult With
                {
                .ProcName = "usp_SaveProjectTypeEfficiency",
                .RootName = "ProjectTypeEfficiency",
                .Parameters = sqlParams,
                .ProcType = Constants.Enums.ProcType.SAVE
                }

                TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTicks As Int64 = Date.Now.Ticks

                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(DBQuery.usp_SaveProjectTypeEfficiency),
                        .CommandText = result.ProcName
                    }

                    cmd.Parameters.AddRange(sqlParams.ToArray)
                    cmd.ExecuteNonQuery()

                    ' A null output ID is treated as a failure and goes through the general
                    ' exception path into Finalise.
                    If cmd.Parameters.Item("@ProjectTypeEfficiencyID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ProjectTypeEfficiencyID")
                    Else
                        result.ReturnValue = cmd.Parameters.Item("@ProjectTypeEfficiencyID").Value
                    End If
                    result.Finalise(clientName, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    result.Finalise(clientName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(clientName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether or not the save succeeded, clearing the DBUser_Search and
                    ' ProjectTypeEfficiency caches.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try
                Return result
            Finally
                TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Follows the same flow as Save, but with one input-only parameter and no value read back.
        ''' </summary>
        Public Function Delete(ProjectTypeEfficiencyID As Int32?) As ProcResult
            Dim sqlParams As New List(Of SqlClient.SqlParameter)
            Dim clientName As String = Nothing

            TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("ProjectTypeEfficiencyID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeEfficiencyID))
                Dim result As New ProcResult With
                {
                .ProcName = "usp_DeleteProjectTypeEfficiency",
                .RootName = "ProjectTypeEfficiency",
                .Parameters = sqlParams,
                .ProcType = Constants.Enums.ProcType.DELETE
                }


                TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTicks As Int64 = Date.Now.Ticks

                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(DBQuery.usp_DeleteProjectTypeEfficiency),
                        .CommandText = result.ProcName
                    }

                    cmd.Parameters.AddRange(sqlParams.ToArray)
                    cmd.ExecuteNonQuery()

                    result.Finalise(clientName, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    result.Finalise(clientName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(clientName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Cache expiry runs regardless of whether the delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try
                Return result
            Finally
                TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
