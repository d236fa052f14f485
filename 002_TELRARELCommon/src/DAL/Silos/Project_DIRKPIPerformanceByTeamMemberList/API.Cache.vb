' Runs the per-team-member DIR KPI performance stored procedure and keeps its results in an
' in-memory cache held by each API instance. Get first drops expired items, then looks for a
' cached result whose filters cover the request. If none is found, it queries the database, trims
' the rows to MaxRows, and stores the new item. Either way, ApplyLinq narrows the stored rows to
' the requested filters. Optional hour-glass and max-rows callbacks let a UI react to the call.
Namespace DAL.Silos.Project_DIRKPIPerformanceByTeamMemberList

  Public Class API

    ''' <summary>
    ''' Supplied once at construction and used for every connection that Get opens.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' A BlockingCollection lets concurrent callers TryTake and Add items. By default it is backed
    ''' by a FIFO queue.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Project_DIRKPIPerformanceByTeamMemberList"

    ''' <summary>
    ''' True only when exactly one cached item has this ID. Zero matches or duplicates give False.
    ''' Being the default property, it is read as api(id).
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)

      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional DateFrom As System.Nullable(Of DateTime) = Nothing, Optional DateTo As System.Nullable(Of DateTime) = Nothing, Optional TeamRoleID As System.Nullable(Of Integer) = Nothing, Optional HasNoParentProject As Boolean = False, Optional OfficeID As System.Nullable(Of Integer) = Nothing, Optional WorkflowTypeID As System.Nullable(Of Integer) = Nothing, Optional JobTitleGroupID As System.Nullable(Of Integer) = Nothing, Optional RoleKPIReportStatusID As System.Nullable(Of Integer) = Nothing, Optional TeamMemberUID As System.Nullable(Of Integer) = Nothing, Optional ParentUserGroupID As System.Nullable(Of Integer) = Nothing, Optional IsTeamMemberActive As Boolean = False) As CacheItem
      ' Starts as an unfilled item. A matching cached item replaces it, and the MasterData check
      ' below then decides whether a query is needed.
      Dim ci As CacheItem = New CacheItem(DateFrom, DateTo, TeamRoleID, HasNoParentProject, OfficeID, WorkflowTypeID, JobTitleGroupID, RoleKPIReportStatusID, TeamMemberUID, ParentUserGroupID, IsTeamMemberActive)
      ci.ProcName = "usp_GetProject_DIRKPIPerformanceByTeamMemberList"
      ci.RootName = "Project_DIRKPIPerformanceByTeamMemberList"
      ci.RootDisplayName = "Project_DIRKPIPerformanceByTeamMemberList"
      Dim SpName As String = Nothing
      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
      Try
        ' The upper bound is read once. Each pass takes one item and re-adds it only if it has not
        ' expired, so one sweep rotates the queue and drops expired entries. For example, with 3
        ' items and 1 expired, 2 remain. A failed TryTake adds nothing.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        ' Items are searched newest expiry first, so the freshest matching item wins.
        For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
          ' A truncated item lacks rows beyond MaxRows, so it is reused only when every filter is
          ' exactly equal. Continue For skips the looser test below.
          If item.IsMaxRows Then
            If Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso
                    Common.Helpers.GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso
                    Common.Helpers.GeneralHelpers.ExactMatch(item.TeamRoleID, TeamRoleID) AndAlso
                    Common.Helpers.GeneralHelpers.ExactMatch(item.HasNoParentProject, HasNoParentProject) AndAlso
                    Common.Helpers.GeneralHelpers.ExactMatch(item.OfficeID, OfficeID) AndAlso
                    Common.Helpers.GeneralHelpers.ExactMatch(item.WorkflowTypeID, WorkflowTypeID) AndAlso
                    Common.Helpers.GeneralHelpers.ExactMatch(item.JobTitleGroupID, JobTitleGroupID) AndAlso
                    Common.Helpers.GeneralHelpers.ExactMatch(item.RoleKPIReportStatusID, RoleKPIReportStatusID) AndAlso
                    Common.Helpers.GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) AndAlso
                    Common.Helpers.GeneralHelpers.ExactMatch(item.ParentUserGroupID, ParentUserGroupID) AndAlso
                    Common.Helpers.GeneralHelpers.ExactMatch(item.IsTeamMemberActive, IsTeamMemberActive) Then
              ci = item
              Exit For
            Else
              Continue For
            End If
          End If
          ' Dates must match exactly. Each other cached filter must be empty or equal to the
          ' request. For example, an item cached with OfficeID empty serves a request for office
          ' 5, and ApplyLinq filters it later. A flag cached as False counts as unfiltered: cached
          ' False with a True request matches, but cached True with a False request does not.
          If Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso
                    Common.Helpers.GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then
            If (item.TeamRoleID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.TeamRoleID, TeamRoleID)) Then
              If item.HasNoParentProject = False OrElse item.HasNoParentProject = HasNoParentProject Then
                If (item.OfficeID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.OfficeID, OfficeID)) Then
                  If (item.WorkflowTypeID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.WorkflowTypeID, WorkflowTypeID)) Then
                    If (item.JobTitleGroupID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.JobTitleGroupID, JobTitleGroupID)) Then
                      If (item.RoleKPIReportStatusID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.RoleKPIReportStatusID, RoleKPIReportStatusID)) Then
                        If (item.TeamMemberUID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID)) Then
                          If (item.ParentUserGroupID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ParentUserGroupID, ParentUserGroupID)) Then
                            If item.IsTeamMemberActive = False OrElse item.IsTeamMemberActive = IsTeamMemberActive Then
                              ci = item
                              Exit For
                            End If
                          End If
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            End If
          End If
        Next
        ' No reusable item was found. The ID comes from the current ticks, and the timeout, expiry
        ' and row limit come from per-procedure settings.
        If ci.MasterData Is Nothing Then
          ci.CacheItemID = DateTime.Now.Ticks
          ci.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_DIRKPIPerformanceByTeamMemberList)
          ci.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_DIRKPIPerformanceByTeamMemberList)
          ci.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_DIRKPIPerformanceByTeamMemberList)
          Dim c As Framework.Connection = New Framework.Connection
          Dim cmd As Microsoft.Data.SqlClient.SqlCommand
          Dim da As Microsoft.Data.SqlClient.SqlDataAdapter = New Microsoft.Data.SqlClient.SqlDataAdapter
          Dim dt As DataTable = New DataTable
          Dim id As Long = DateTime.Now.Ticks
          ' Parameters keeps one fresh set. The command below receives a second set from another
          ' read.
          ci.Parameters = ci.SQLParameters

          Try
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            ' A failed open becomes an exception, so it is recorded through Finalise like any
            ' other failure.
            If c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(c.ConnectionError)
            cmd = New Microsoft.Data.SqlClient.SqlCommand
            cmd.Connection = c.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = ci.QueryTimeout
            cmd.CommandText = ci.ProcName
            cmd.Parameters.AddRange(ci.SQLParameters.ToArray())
            da.SelectCommand = cmd
            ' BeginLoadData suspends notifications, index upkeep and constraints while Fill loads
            ' rows. EndLoadData restores them.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            ' For example, with MaxRows 500 and 750 rows returned, the first 500 are kept and the
            ' item is flagged IsMaxRows.
            If dt.Rows.Count > ci.MaxRows Then
              ci.IsMaxRows = True
              dt = dt.AsEnumerable().Take(ci.MaxRows.Value).CopyToDataTable()
            End If
            ci.MasterData = dt
            ' Only a successfully filled item is cached. After a failure, the next call queries
            ' again.
            CacheItemList.Add(ci)
            ci.Finalise(SpName, id)
          Catch ex As Microsoft.Data.SqlClient.SqlException
            ci.Finalise(SpName, id, , , ex)
          Catch ex As Exception
            ci.Finalise(SpName, id, , ex)
          Finally
            ' Runs on success and failure alike, so the connection and adapter are always
            ' released.
            If c IsNot Nothing Then
              c.CloseConn()
            End If
            c.Dispose()
            da.Dispose()
          End Try
          ' A failed item is returned as is, without ApplyLinq. Callers check Success.
          If ci.Success = False Then
            Return ci
          End If
        End If
        ' This fires for both a freshly truncated result and a reused truncated item.
        If ci.IsMaxRows Then
          Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
        End If
        ' Dates are left out because they already matched exactly. The remaining filters narrow a
        ' broader cached set to this request.
        Return ci.ApplyLinq(TeamRoleID, HasNoParentProject, OfficeID, WorkflowTypeID, JobTitleGroupID, RoleKPIReportStatusID, TeamMemberUID, ParentUserGroupID, IsTeamMemberActive)
      Finally
        ' Runs on every exit path, including the early return and any exception.
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

  Public Class CacheExpiry

  End Class

End Namespace
