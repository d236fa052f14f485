' Caches and serves workflow action rows read through stored procedures, and saves or deletes
' single actions. Get first prunes expired cache entries, then looks for a cached result whose
' filters cover the request. It loads from the database only when no cached entry covers the
' request, and it passes the result through ApplyLinq with the requested filters. Save and Delete
' run their procedures on a new connection and trigger the related cache expiry whether or not the
' call succeeded. Exceptions raised while talking to the database are recorded through Finalise on
' the returned object instead of propagating.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports Azure.Core
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Models
Imports TELRAREL.Common.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports TELRAREL.Common.DAL.AppDBAbstraction

Namespace DAL.Silos.WorkflowAction

''' <summary>
''' Each instance owns its own cache list, so cached results are shared only by callers that hold
''' the same API object.
''' </summary>
Public Class API


    ''' <summary>
    ''' Server, database, user name and password passed to Connection.OpenConn by every method here.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Holds loaded results. Get prunes expired entries and adds newly loaded ones.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "WorkflowAction"

    ''' <summary>
    ''' Looks up a cache entry by its CacheItemID (the tick count set at load) and is True only when
    ''' exactly one entry has that ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' The Boolean filters default to False, and the cache lookup treats a cached False as "not
    ''' filtered on this flag".
    ''' </summary>
    Public Function [Get](
        Optional WorkflowStatusID As Integer? = Nothing,
        Optional WorkflowTypeID As Integer? = Nothing,
        Optional IsActive As Boolean = Nothing,
        Optional IsNotUniversal As Boolean = Nothing) _
    As CacheItem


        ' The new item carries the requested filters. It is replaced by a cached item if one
        ' matches, otherwise it is loaded and cached itself.
        Dim ci As New CacheItem(WorkflowStatusID, WorkflowTypeID, IsActive, IsNotUniversal)
        ci.ProcName = "usp_GetWorkflowAction"
        ci.RootName = "WorkflowAction"
        ci.RootDisplayName = "WorkflowAction"
        Dim SQLerror As String = Nothing

        ' Track API activity
        RENNONOR.LastActivityDateTime = Date.Now

        ' The outer Finally hides the hourglass on every path, including cache hits where it was
        ' never shown.
        Try

            ' Maintenance
            For n = 1 To CacheItemList.Count
                ' The loop runs once per entry counted at the start. Each entry is taken out and
                ' put back only if it has not expired, so expired entries are dropped and live
                ' ones cycle through the queue.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            ' Newest expiry first, so the most recently loaded matching entry wins.
            For Each item In (From cacheitem In CacheItemList Order By cacheitem.ExpiryDateTime Descending)
                ' A truncated result lacks rows, so it can only be reused for a request with the
                ' same filter values.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.WorkflowStatusID, WorkflowStatusID) AndAlso
                   GeneralHelpers.ExactMatch(item.WorkflowTypeID, WorkflowTypeID) AndAlso
                   GeneralHelpers.ExactMatch(item.IsActive, IsActive) AndAlso
                   GeneralHelpers.ExactMatch(item.IsNotUniversal, IsNotUniversal) Then
                        ci = item
                        Exit For
                    End If
                Else
                    ' A complete result can cover a narrower request. For example, a cached entry
                    ' with no status, type 3 and IsActive False serves a request for status 5,
                    ' type 3 and IsActive True, because ApplyLinq then narrows it with the
                    ' requested values. WorkflowTypeID must always match.
                    If item.WorkflowStatusID Is Nothing OrElse GeneralHelpers.ExactMatch(item.WorkflowStatusID, WorkflowStatusID) Then ' Cache closer to root       
                        If GeneralHelpers.ExactMatch(item.WorkflowTypeID, WorkflowTypeID) Then  ' Cache closer to root   
                            If Not item.IsActive OrElse item.IsActive = IsActive Then ' Cache closer to root   
                                If Not item.IsNotUniversal OrElse item.IsNotUniversal = IsNotUniversal Then ' Cache closer to root   
                                    ci = item
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' Load RefData from data store
            If ci.MasterData Is Nothing Then

                ' Tick count becomes the ID that CacheExists searches for.
                ci.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row limit all come from per-procedure settings in
                ' the data layer.
                ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWorkflowAction)
                ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWorkflowAction)
                ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWorkflowAction)

                Dim Conn As New Connection
                Dim Cmd As SqlCommand
                Dim DataAdaptor As New SqlDataAdapter
                Dim DataTable1 As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                ci.Parameters = ci.SQLParameters
                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open is raised as an exception carrying the connection error, so it
                    ' lands in the general catch below and is recorded by Finalise.
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)

                    Cmd = New SqlCommand With {
                    .Connection = Conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = ci.QueryTimeout,
                    .CommandText = ci.ProcName
                }
                    Cmd.Parameters.AddRange(ci.SQLParameters.ToArray)

                    DataAdaptor.SelectCommand = Cmd
                    ' BeginLoadData and EndLoadData suspend constraint checks and index
                    ' maintenance while the adapter fills the table.
                    DataTable1.BeginLoadData()
                    DataAdaptor.Fill(DataTable1)
                    DataTable1.EndLoadData()
                    ' With MaxRows 500 and 620 rows returned, only the first 500 are kept and the
                    ' entry is marked truncated. If MaxRows is Nothing, the nullable comparison is
                    ' not True and nothing is cut.
                    If DataTable1.Rows.Count > ci.MaxRows Then
                        ci.IsMaxRows = True
                        DataTable1 = DataTable1.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable
                    End If
                    ci.MasterData = DataTable1
                    ' The entry is added only after a successful fill, so failed loads are never
                    ' cached.
                    CacheItemList.Add(ci)

                    ci.Finalise(SQLerror, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ci.Finalise(SQLerror, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    ci.Finalise(SQLerror, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If Not Conn Is Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                    DataAdaptor.Dispose()
                End Try
                ' A failed load returns the unfiltered item at once, so the max-rows handler and
                ' ApplyLinq are skipped.
                If Not ci.Success Then Return ci
            End If

            ' Max rows hit
            If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

            ' Apply LinqToDataSet
            Return ci.ApplyLinq(WorkflowStatusID, IsActive, IsNotUniversal)

        Finally
            ' Hide Hour Glass
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates one workflow action and returns the resulting ID in
    ''' ProcResult.ReturnValue.
    ''' </summary>
    Public Function Save(
        WorkflowActionID As Integer?,
        WorkflowActionName As String,
        WorkflowStatusID As Integer?,
        IsActive As Boolean,
        AssignToTeamRoleID As Integer?,
        AssignToWorkflowStatusID As Integer?,
        WorkflowTypeID As Integer?,
        IsReviewerQualityReq As Boolean,
        IsSignerQualityReq As Boolean) _
        As ProcResult

        Dim params As New List(Of SqlParameter)
        Dim SQLerror As String = Nothing

        ' Track API activity
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' InputOutput lets the procedure write back the ID of the saved row, for example a new
            ' ID when the input is Nothing.
            params.Add(ParameterHelper.CreateParameter("WorkflowActionID", SqlDbType.Int, ParameterDirection.InputOutput, WorkflowActionID))
            params.Add(ParameterHelper.CreateParameter("WorkflowActionName", SqlDbType.VarChar, ParameterDirection.Input, WorkflowActionName))
            params.Add(ParameterHelper.CreateParameter("WorkflowStatusID", SqlDbType.Int, ParameterDirection.Input, WorkflowStatusID))
            params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            params.Add(ParameterHelper.CreateParameter("AssignToTeamRoleID", SqlDbType.Int, ParameterDirection.Input, AssignToTeamRoleID))
            params.Add(ParameterHelper.CreateParameter("AssignToWorkflowStatusID", SqlDbType.Int, ParameterDirection.Input, AssignToWorkflowStatusID))
            params.Add(ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID))
            params.Add(ParameterHelper.CreateParameter("IsReviewerQualityReq", SqlDbType.Bit, ParameterDirection.Input, IsReviewerQualityReq))
            params.Add(ParameterHelper.CreateParameter("IsSignerQualityReq", SqlDbType.Bit, ParameterDirection.Input, IsSignerQualityReq))
            ' ProcType SAVE and the root name describe the call to Finalise and to any reporting
            ' that reads ProcResult.
            Dim pResult = New ProcResult With {
            .ProcName = "usp_SaveWorkflowAction",
            .RootName = "WorkflowAction",
            .Parameters = params,
            .ProcType = ProcType.SAVE
        }

            ' Show Hour Glass
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim Conn As New Connection
            Dim Cmd As SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try

                ' Connection failure is turned into an exception so the catch blocks record it on
                ' pResult.
                If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
                Cmd = New SqlCommand With {
                .Connection = Conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveWorkflowAction),
                .CommandText = pResult.ProcName
            }
                Cmd.Parameters.AddRange(params.ToArray)
                Cmd.ExecuteNonQuery()
                ' A missing output ID is treated as a failure and reported through the general
                ' catch rather than returned as an empty value.
                If Cmd.Parameters("@WorkflowActionID").Value Is DBNull.Value Then Throw New Exception("No value was returned for WorkflowActionID")
                pResult.ReturnValue = Cmd.Parameters("@WorkflowActionID").Value
                pResult.Finalise(SQLerror, startTicks, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                pResult.Finalise(SQLerror, startTicks, Nothing, Nothing, ex, False)

            Catch ex As Exception
                pResult.Finalise(SQLerror, startTicks, Nothing, ex, Nothing, False)

            Finally

                ' Expire related cache
                CacheExpiry.ExpireSaveRelatedCache()

                If Not Conn Is Nothing Then Conn.CloseConn()
                Conn.Dispose()

            End Try
            ' Callers must check the result's outcome, because database errors are recorded on
            ' pResult, not rethrown.
            Return pResult

        Finally
            ' Hide Hour Glass
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Deletes one workflow action by ID. No value is read back, and success depends only on the
    ''' procedure not raising an error.
    ''' </summary>
    Public Function Delete(
        WorkflowActionID As Integer?) _
        As ProcResult

        Dim params As New List(Of SqlParameter)
        Dim SQLerror As String = Nothing

        ' Track API activity
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            params.Add(ParameterHelper.CreateParameter("WorkflowActionID", SqlDbType.Int, ParameterDirection.Input, WorkflowActionID))
            Dim pResult = New ProcResult With {
            .ProcName = "usp_DeleteWorkflowAction",
            .RootName = "WorkflowAction",
            .Parameters = params,
            .ProcType = ProcType.DELETE
        }

            ' Show Hour Glass
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim Conn As New Connection
            Dim Cmd As SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try

                If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
                Cmd = New SqlCommand With {
                .Connection = Conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteWorkflowAction),
                .CommandText = pResult.ProcName
            }
                Cmd.Parameters.AddRange(params.ToArray)
                ' Success is recorded on ExecuteNonQuery alone; the affected row count is not
                ' checked.
                Cmd.ExecuteNonQuery()
                pResult.Finalise(SQLerror, startTicks, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
                pResult.Finalise(SQLerror, startTicks, Nothing, Nothing, ex, False)

            Catch ex As Exception
                pResult.Finalise(SQLerror, startTicks, Nothing, ex, Nothing, False)

            Finally

                ' Expire related cache
                CacheExpiry.ExpireDeleteRelatedCache()

                If Not Conn Is Nothing Then Conn.CloseConn()
                Conn.Dispose()

            End Try
            Return pResult

        Finally
            ' Hide Hour Glass
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function


End Class

End Namespace
