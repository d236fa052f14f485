' Job title data is read, saved and deleted through stored procedures, and related report caches
' are cleared after each change. API.Get first drops expired entries from its per-instance
' CacheItemList and reuses the freshest matching entry. Only when nothing matches does it fill a
' DataTable from usp_GetJobTitle, trim it to MaxRows, cache it and pass it through ApplyLinq. Save
' and Delete each run one procedure and, in their Finally blocks, call the matching CacheExpiry
' routine whether or not the call succeeded. All three methods update the shared RENNONOR state
' (LastActivityDateTime and the DAL hourglass hooks), and Get also calls the max-rows hook.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.JobTitleGroup

    ''' <summary>
    ''' Holds the cache-clearing routines that API.Save and API.Delete call after every attempt.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Runs from the Finally block of API.Save, so it fires even when the save failed. It
        ''' empties each listed RENNONOR.DataLayer cache and raises the menu-count flag.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            'Data summary reports (these reports often combine data from other data tables)
            RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobTitleGroup.CacheItemList.Clear()    ' this list is shared between this data table and several other tables because team members belong to a job title group
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()                    ' the ProjectQuality_List cache is used to populate the ToDo List items. When data is saved, view models related to ToDo List items need to be refreshed
            RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()

            'Guidance summary reports (Same combining data summary as in Data section above) 
            RENNONOR.DataLayer.QualityDesc.CacheItemList.Clear()

            'TimesheetKPI Entity
            RENNONOR.DataLayer.TimesheetKPI_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TimesheetKPI_SummaryList.CacheItemList.Clear()
        End Sub

        ''' <summary>
        ''' Clears exactly the same caches and sets the same flag as ExpireSaveRelatedCache;
        ''' API.Delete calls this one, so keep both lists in step when adding or removing a cache.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            'Data summary reports (these reports often combine data from other data tables)
            RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
            RENNONOR.DataLayer.JobTitleGroup.CacheItemList.Clear()    ' this list is shared between this data table and several other tables because team members belong to a job title group
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()                    ' the ProjectQuality_List cache is used to populate the ToDo List items. When data is saved, view models related to ToDo List items need to be refreshed
            RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()

            'Guidance summary reports (Same combining data summary as in Data section above) 
            RENNONOR.DataLayer.QualityDesc.CacheItemList.Clear()

            'TimesheetKPI Entity
            RENNONOR.DataLayer.TimesheetKPI_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TimesheetKPI_SummaryList.CacheItemList.Clear()

        End Sub
    End Class

#Region " CacheItem "

    ''' <summary>
    ''' The job title group cache item shadows the base class's parameter properties by name through
    ''' Overloads. Both properties build their lists from scratch on every read.
    ''' </summary>
    Public Class CacheItem
        Inherits TELRAREL.Common.DAL.Framework.CacheItem

        '  need Public Overloads for both SQl and LINQ to meet interface requirements. CacheItemBase already contains this code.
        Public Overloads ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                ' The list is always empty, so a command built from it passes no parameters to its
                ' procedure.
                Dim ParameterList As New List(Of SqlParameter)
                Return ParameterList
            End Get
        End Property

        ''' <summary>
        ''' Builds a new list on each read and copies SQLParameters into it, so the LINQ parameter
        ''' set always equals the SQL set (currently empty).
        ''' </summary>
        Public Overloads ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim ParameterList As New List(Of SqlParameter)
                ParameterList.AddRange(SQLParameters)

                Return ParameterList
            End Get
        End Property

        Public Sub New()
        End Sub
    End Class

#End Region

End Namespace

Namespace DAL.Silos.JobTitle

    ''' <summary>
    ''' Every call opens and closes its own connection using the credentials given at construction;
    ''' only CacheItemList persists between calls.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Per-instance store of loaded results. Get only uses non-blocking TryTake and Add, so the
        ''' collection acts as a thread-safe bag rather than a producer/consumer queue.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "JobTitle"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Returns True only when exactly one cached item has this ID; zero matches, or two
                ' items created in the same tick, both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a cached or freshly loaded result for the IsActive filter. Failures are reported
        ''' on the returned item through Finalise rather than thrown.
        ''' </summary>
        Public Function [Get](Optional IsActive As Boolean = False) As CacheItem

            ' Default result used when no cached entry matches; it carries the procedure name that
            ' a fresh load will execute.
            Dim c As New CacheItem(IsActive) With {
                .ProcName = "usp_GetJobTitle",
                .RootName = "JobTitle",
                .RootDisplayName = "JobTitle"
            }

            Dim additionalMessage As String = Nothing

            ' Activity time is stamped on every call, including cache hits.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                'Expire all relevant cache items here 
                For n = 1 To CacheItemList.Count
                    ' The loop count is fixed at the starting Count, so each item is taken once
                    ' and re-added only if it has not expired. Example: with three items, one past
                    ' its ExpiryDateTime, two remain afterwards.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                'Use newly fetched cache item if it exists
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' Items are scanned newest-expiry first, so the most recently loaded match
                    ' wins.
                    If item.IsMaxRows Then
                        ' A truncated item holds only the first MaxRows rows, so it is reused only
                        ' for a request whose IsActive value matches it exactly.
                        If Not GeneralHelpers.ExactMatch(item.IsActive, IsActive) Then Continue For
                        c = item
                        Exit For
                    Else
                        ' A full item loaded with IsActive False is reused for any request, while
                        ' one loaded with True serves only True requests. The caller's filter is
                        ' applied later by ApplyLinq.
                        If item.IsActive = False OrElse item.IsActive = IsActive Then
                            c = item
                            Exit For
                        End If
                    End If
                Next item

                ' MasterData is still Nothing only when no cached item was picked, which triggers
                ' a database load.
                If c.MasterData Is Nothing Then

                    ' The tick count becomes the ID that CacheExists looks up.
                    c.CacheItemID = DateTime.Now.Ticks

                    ' Timeout, expiry minutes and row limit are looked up per procedure on every
                    ' fresh load.
                    c.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetJobTitle)
                    c.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetJobTitle)
                    c.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetJobTitle)

                    Dim oConn As New TELRAREL.Common.DAL.Framework.Connection()
                    Dim oDataAdapter As New SqlDataAdapter()
                    Dim oCommand As SqlCommand
                    Dim oData As New DataTable
                    Dim sqlStartDateTime As Long = DateTime.Now.Ticks

                    ' Records the parameter set on the item; the same property is read again below
                    ' to build the command.
                    c.Parameters = c.SQLParameters

                    Try

                        ' The hourglass is shown only on a fresh load, but the outer Finally hides
                        ' it on every call.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes a general exception carrying the connection error.
                        ' It is caught below and recorded through Finalise, so Get returns a
                        ' failed item rather than throwing.
                        If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConn.ConnectionError)

                        oCommand = New SqlCommand With {
                            .Connection = oConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = c.QueryTimeout,
                            .CommandText = c.ProcName
                        }
                        oCommand.Parameters.AddRange(c.SQLParameters.ToArray())
                        oDataAdapter.SelectCommand = oCommand

                        ' BeginLoadData and EndLoadData suspend notifications, index upkeep and
                        ' constraint checks while Fill loads the rows.
                        oData.BeginLoadData()
                        oDataAdapter.Fill(oData)
                        oData.EndLoadData()

                        ' When MaxRows is Nothing the lifted comparison yields Nothing, which If
                        ' treats as False, so no trimming happens. Example: with MaxRows 500 and
                        ' 620 rows returned, IsMaxRows is set and only the first 500 rows are
                        ' kept.
                        If oData.Rows.Count > c.MaxRows Then
                            c.IsMaxRows = True
                            oData = oData.AsEnumerable().Take(c.MaxRows.Value).CopyToDataTable
                        End If

                        c.MasterData = oData
                        ' The item is cached only after its data is set, so a load that throws
                        ' before this line is never cached.
                        CacheItemList.Add(c)

                        ' Finalise takes a general exception in the fourth slot and a SqlException
                        ' in the fifth; the success call passes neither.
                        c.Finalise(additionalMessage, sqlStartDateTime, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        c.Finalise(additionalMessage, sqlStartDateTime, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        c.Finalise(additionalMessage, sqlStartDateTime, Nothing, ex, Nothing, False)
                    Finally
                        If oConn IsNot Nothing Then oConn.CloseConn()
                        oConn.Dispose()
                        oDataAdapter.Dispose()
                    End Try

                    ' A failed load is returned as is, skipping the max-rows hook and ApplyLinq.
                    If Not c.Success Then Return c

                End If

                ' The hook runs for truncated items on both fresh loads and cache hits.
                If c.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(c)

                ' Both cache hits and fresh loads are returned through ApplyLinq with the caller's
                ' IsActive value.
                Return c.ApplyLinq(IsActive)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Inserts or updates a job title through usp_SaveJobTitle and returns the resulting ID in
        ''' ReturnValue.
        ''' </summary>
        Public Function Save(IsActive As Boolean, JobTitleID As Integer?, JobTitleName As String, JobTitleGroupID As Integer?, TargetEfficiencyHours As Integer?) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim additionalMessage As String = Nothing
            Dim r As ProcResult

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                ' This is an input/output parameter: the caller's ID (or Nothing) goes in, and the
                ' procedure's ID comes back through the same parameter.
                parameters.Add(ParameterHelper.CreateParameter("JobTitleID", SqlDbType.Int, ParameterDirection.InputOutput, JobTitleID))
                parameters.Add(ParameterHelper.CreateParameter("JobTitleName", SqlDbType.VarChar, ParameterDirection.Input, JobTitleName))
                parameters.Add(ParameterHelper.CreateParameter("JobTitleGroupID", SqlDbType.Int, ParameterDirection.Input, JobTitleGroupID))
                parameters.Add(ParameterHelper.CreateParameter("TargetEfficiencyHours", SqlDbType.Int, ParameterDirection.Input, TargetEfficiencyHours))

                r = New ProcResult With {
                    .ProcName = "usp_SaveJobTitle",
                    .RootName = "JobTitle",
                    .Parameters = parameters,
                    .ProcType = ProcType.SAVE
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim oConn As New Connection
                Dim oCommand As SqlCommand
                Dim sqlStartDateTime As Long = DateTime.Now.Ticks

                Try

                    If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConn.ConnectionError)

                    oCommand = New SqlCommand With {
                        .Connection = oConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveJobTitle),
                        .CommandText = r.ProcName
                    }

                    oCommand.Parameters.AddRange(parameters.ToArray())
                    oCommand.ExecuteNonQuery()

                    ' A null output ID is treated as failure: the exception is caught below and
                    ' recorded on r.
                    If oCommand.Parameters("@JobTitleID").Value Is DBNull.Value Then Throw New Exception("No value was returned for JobTitleID")
                    ' The ID is read back by its "@JobTitleID" parameter name after
                    ' ExecuteNonQuery completes.
                    r.ReturnValue = DirectCast(oCommand.Parameters("@JobTitleID").Value, Integer?)

                    r.Finalise(additionalMessage, sqlStartDateTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    r.Finalise(additionalMessage, sqlStartDateTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    r.Finalise(additionalMessage, sqlStartDateTime, Nothing, ex, Nothing, False)
                Finally
                    ' Cache expiry sits in Finally, so related caches are cleared after every save
                    ' attempt, including failed ones, and before the connection closes.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If oConn IsNot Nothing Then oConn.CloseConn()
                    oConn.Dispose()
                End Try

                Return r

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Deletes one job title through usp_DeleteJobTitle. The outcome is reported only through
        ''' Finalise on the returned ProcResult.
        ''' </summary>
        Public Function Delete(JobTitleID As Integer?) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim additionalMessage As String = Nothing
            Dim r As ProcResult

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Unlike in Save, the ID here is input only, and nothing is read back after
                ' execution.
                parameters.Add(ParameterHelper.CreateParameter("JobTitleID", SqlDbType.Int, ParameterDirection.Input, JobTitleID))

                r = New ProcResult With {
                    .ProcName = "usp_DeleteJobTitle",
                    .RootName = "JobTitle",
                    .Parameters = parameters,
                    .ProcType = ProcType.DELETE
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim oConn As New Connection
                Dim oCommand As SqlCommand
                Dim sqlStartDateTime As Long = DateTime.Now.Ticks

                Try

                    If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConn.ConnectionError)

                    oCommand = New SqlCommand With {
                        .Connection = oConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteJobTitle),
                        .CommandText = r.ProcName
                    }

                    oCommand.Parameters.AddRange(parameters.ToArray())
                    oCommand.ExecuteNonQuery()

                    r.Finalise(additionalMessage, sqlStartDateTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    r.Finalise(additionalMessage, sqlStartDateTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    r.Finalise(additionalMessage, sqlStartDateTime, Nothing, ex, Nothing, False)
                Finally
                    ' Delete clears the same related caches as Save, again whether the procedure
                    ' succeeded or failed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If oConn IsNot Nothing Then oConn.CloseConn()
                    oConn.Dispose()
                End Try

                Return r

            Finally
                ' Hides the hourglass on every path, including when building the parameters throws
                ' before it was shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
