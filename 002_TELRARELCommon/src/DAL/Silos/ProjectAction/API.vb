' Wraps three project-action stored procedures: a cached read, a save and a delete, each opening
' its own connection with the credentials given at construction. Get first drops expired entries
' from the shared in-memory list, then reuses the newest entry whose ProjectActionID matches. Only
' on a miss does it run the procedure, trim the rows to the configured maximum and store the new
' entry. Save and Delete run non-query procedures, report through a finalised ProcResult, and
' trigger related cache expiry in their Finally blocks whether or not the call succeeded. Each of
' the three calls stamps the last-activity time and invokes the hide-hourglass hook on the way
' out.
Imports System.Collections.Concurrent
Imports Microsoft.Data

Namespace DAL.Silos.ProjectAction
    Public Class API
        ''' <summary>
        ''' Captured once and used for every OpenConn call in Get, Save and Delete.
        ''' </summary>
        Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by all Get calls on this instance; the expiry sweep takes items out and re-adds
        ''' live ones, so their order is not stable, which is why Get sorts by ExpiryDateTime before
        ''' searching.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "ProjectAction"

        Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Being the Default property, api(id) reads as this check; it is True only when exactly
        ''' one item carries that CacheItemID, which Get stamps from Date.Now.Ticks and not from
        ''' ProjectActionID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional ProjectActionID As System.Nullable(Of Integer) = Nothing) As CacheItem
            ' A fresh item has no MasterData, and that is what later decides whether the procedure
            ' must run.
            Dim result As New CacheItem(ProjectActionID)
            result.ProcName = "usp_GetProjectAction"
            result.RootName = "ProjectAction"
            result.RootDisplayName = "ProjectAction"
            Dim msg As String = Nothing
            Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                'expire old cache items
                For n = 1 To CacheItemList.Count
                    ' The loop runs Count times as measured at its start; each pass takes one item
                    ' and re-adds it only if its expiry is still in the future, so live items
                    ' cycle back and expired ones drop out. If TryTake finds nothing, AndAlso
                    ' stops before taken is read.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'check if there's an applicable, non-expired cache item
                For Each cacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime) 'get the latest
                    ' Either branch reuses an item only when ExactMatch holds, and because items
                    ' are visited newest-expiry first, the first match is the freshest one.
                    If cacheItem.IsMaxRows Then
                        If Helpers.GeneralHelpers.ExactMatch(cacheItem.ProjectActionID, ProjectActionID) Then
                            'because MaxRows was on, we need to find an exact match
                            result = cacheItem
                            Exit For
                        End If
                    Else
                        If Helpers.GeneralHelpers.ExactMatch(cacheItem.ProjectActionID, ProjectActionID) Then
                            result = cacheItem
                            Exit For
                        End If
                    End If
                Next

                ' A reused item already carries MasterData, so only a miss reaches the database; a
                ' failed fill leaves MasterData Nothing and is never added to the list.
                If result.MasterData Is Nothing Then 'do proc if no applicable cache item exists

                    'populate non-parameter props
                    result.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row limit are looked up per procedure from the
                    ' data layer settings.
                    result.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectAction) 'ProcID=17819
                    result.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectAction) 'ProcID=17819
                    result.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectAction) 'ProcID=17819

                    Dim dbConnection As New Framework.Connection
                    Dim dbCommand As SqlClient.SqlCommand
                    Dim dbDataAdaptor As New SqlClient.SqlDataAdapter
                    Dim masterData As New DataTable
                    ' Start ticks are passed to Finalise so it can time the call.
                    Dim procStartTicks As Long = Date.Now.Ticks
                    ' Recorded on the result before execution so the parameters are available even
                    ' when the call fails.
                    result.Parameters = result.SQLParameters
                    Try
                        ' The null-conditional call makes this a no-op when no UI handler is
                        ' registered.
                        Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception carrying the connection error, so it
                        ' is finalised by the general Catch like any other failure.
                        If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)
                        dbCommand = New SqlClient.SqlCommand With {
                            .Connection = dbConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                            }
                        dbCommand.Parameters.AddRange(result.SQLParameters.ToArray)
                        dbDataAdaptor.SelectCommand = dbCommand
                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads the rows.
                        masterData.BeginLoadData()
                        dbDataAdaptor.Fill(masterData)
                        masterData.EndLoadData()
                        Dim rowCount As Integer = masterData.Rows.Count
                        ' With MaxRows 500 and 730 rows returned, IsMaxRows becomes True and the
                        ' table is replaced by a copy of the first 500 rows; with exactly 500 rows
                        ' nothing is trimmed.
                        If rowCount > result.MaxRows Then 'MaxRows and resultset exceeded Max
                            result.IsMaxRows = True
                            masterData = masterData.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If
                        result.MasterData = masterData

                        ' Only a successful fill reaches this point, so failed reads are never
                        ' cached.
                        CacheItemList.Add(result)
                        result.Finalise(msg, procStartTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors go into a different Finalise argument than other exceptions,
                        ' letting callers tell database failures apart.
                        result.Finalise(msg, procStartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(msg, procStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        dbConnection?.CloseConn()
                        dbConnection.Dispose()
                        dbDataAdaptor.Dispose()
                    End Try
                    ' On failure the max-rows handler is skipped, but the outer Finally still
                    ' hides the hourglass.
                    If Not result.Success Then Return result
                End If

                ' This applies to cached results too, so reusing a truncated item fires the
                ' max-rows handler again.
                If result.IsMaxRows Then
                    Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                Return result
            Finally
                ' Runs on every exit path, including cache hits where the show hook was never
                ' invoked.
                Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' The procedure sends ProjectActionID back through an InputOutput parameter, which becomes
        ''' ReturnValue on the result.
        ''' </summary>
        Public Function Save(ProjectActionID As System.Nullable(Of Integer), ProjectID As System.Nullable(Of Integer), WorkflowActionID As System.Nullable(Of Integer), AssignToUID As System.Nullable(Of Integer), IsOverrideAddedBy As Boolean, OverrideAddedByUID As System.Nullable(Of Integer), OverrideAddedDateTime As System.Nullable(Of Date)) As Framework.ProcResult
            Dim params As New List(Of SqlClient.SqlParameter)
            Dim msg As String = Nothing
            Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                params.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProjectActionID", SqlDbType.Int, ParameterDirection.InputOutput, ProjectActionID))
                params.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProjectID", SqlDbType.Int, ParameterDirection.Input, ProjectID))
                params.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("WorkflowActionID", SqlDbType.Int, ParameterDirection.Input, WorkflowActionID))
                params.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssignToUID", SqlDbType.Int, ParameterDirection.Input, AssignToUID))
                params.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsOverrideAddedBy", SqlDbType.Bit, ParameterDirection.Input, IsOverrideAddedBy))
                params.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("OverrideAddedByUID", SqlDbType.Int, ParameterDirection.Input, OverrideAddedByUID))
                params.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("OverrideAddedDateTime", SqlDbType.DateTime, ParameterDirection.Input, OverrideAddedDateTime))

                ' ProcName doubles as the command text below.
                Dim result As New TELRAREL.Common.DAL.Framework.ProcResult With {.ProcName = "usp_SaveProjectAction", .RootName = "ProjectAction", .Parameters = params, .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.SAVE}
                Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim dbConnection As New Framework.Connection
                Dim dbCommand As SqlClient.SqlCommand
                Dim procStartTicks As Long = Date.Now.Ticks
                Try
                    ' A failed open is thrown so the general Catch finalises it as an error.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)
                    dbCommand = New SqlClient.SqlCommand With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProjectAction), 'ProcID=17820
                        .CommandText = result.ProcName
                    }
                    dbCommand.Parameters.AddRange(params.ToArray)
                    dbCommand.ExecuteNonQuery()

                    ' A DBNull output is treated as failure, so ReturnValue is set only to a real
                    ' value; if the procedure returns 42, ReturnValue is 42.
                    If dbCommand.Parameters("@ProjectActionID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ProjectActionID")
                    result.ReturnValue = DirectCast(dbCommand.Parameters("@ProjectActionID").Value, Integer?)
                    ' The web-cache expiry is recorded only when not running in web mode.
                    If Not Helpers.RENNONOR.IsWeb Then Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveProjectAction) 'ProcID=17820 expire web cache after save

                    result.Finalise(msg, procStartTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    result.Finalise(msg, procStartTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(msg, procStartTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Related cache expiry sits in Finally, so it runs even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    dbConnection?.CloseConn()
                    dbConnection.Dispose()
                End Try

                Return result
            Finally
                Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Follows the same pattern as Save with a single input parameter, and no output value is
        ''' read back.
        ''' </summary>
        Public Function Delete(ProjectActionID As System.Nullable(Of Integer)) As Framework.ProcResult
            Dim params As New List(Of SqlClient.SqlParameter)
            Dim msg As String = Nothing
            Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' An input-only parameter, unlike Save's InputOutput one, since nothing is
                ' returned.
                params.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProjectActionID", SqlDbType.Int, ParameterDirection.Input, ProjectActionID))

                Dim result As New TELRAREL.Common.DAL.Framework.ProcResult With {.ProcName = "usp_DeleteProjectAction", .RootName = "ProjectAction", .Parameters = params, .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.DELETE}
                Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim dbConnection As New Framework.Connection
                Dim dbCommand As SqlClient.SqlCommand
                Dim procStartTicks As Long = Date.Now.Ticks
                Try
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)
                    dbCommand = New SqlClient.SqlCommand With {
                        .Connection = dbConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProjectAction), 'ProcID=18398
                        .CommandText = result.ProcName
                    }
                    dbCommand.Parameters.AddRange(params.ToArray)
                    dbCommand.ExecuteNonQuery()

                    ' As in Save, the web-cache expiry is recorded only outside web mode.
                    If Not Helpers.RENNONOR.IsWeb Then Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteProjectAction) 'ProcID=18398 expire web cache after save

                    result.Finalise(msg, procStartTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    result.Finalise(msg, procStartTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(msg, procStartTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Related cache expiry runs whether or not the delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    dbConnection?.CloseConn()
                    dbConnection.Dispose()
                End Try

                Return result
            Finally
                Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class
End Namespace
