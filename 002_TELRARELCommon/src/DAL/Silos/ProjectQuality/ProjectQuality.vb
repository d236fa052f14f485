' Fetches project quality rows from a stored procedure through an in-memory cache, and saves a
' record through a second procedure. API.Get first drops expired entries from its shared
' collection, then reuses the newest entry whose ProjectQualityID matches, and only queries the
' database when none matches; a successful query result is added to the collection. API.Save runs
' the save procedure, reads the ID back from its input-output parameter, and then calls
' CacheExpiry.ExpireSaveRelatedCache, which clears this cache and the related caches so later
' reads reload. CacheItem holds the filter value and builds the parameter list used for the query.
Option Strict On
Option Explicit On

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel

Namespace DAL.Silos.ProjectQuality

Public Class API

  ''' <summary>
  ''' Server, database and login used to open a new connection on every Get and Save call.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub


  ''' <summary>
  ''' Cached query results, pruned by Get and emptied by ExpireSaveRelatedCache after any save.
  ''' </summary>
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ProjectQuality"
  ''' <summary>
  ''' True only when exactly one cached entry has this CacheItemID; zero entries or duplicates both
  ''' give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function [Get](
                       Optional ProjectQualityID As Integer? = Nothing
                      ) As CacheItem

    ' This new item has no MasterData yet; if the search below finds no match, it stays the
    ' current item and is filled from the database.
    Dim cacheItem As New CacheItem(ProjectQualityID) With {.ProcName = "usp_GetProjectQuality", .RootName = "ProjectQuality", .RootDisplayName = "ProjectQuality"}
    Dim connFailureMessage As String = Nothing

    RENNONOR.LastActivityDateTime = Now

    Try

      ' Count is read once, so each item present at the start is taken once and put back only if
      ' it has not expired; with three items and one expired, two remain. If another thread
      ' empties the list first, TryTake fails and the pass does nothing.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
      Next

      ' Ordering by expiry, latest first, makes the most recently loaded matching entry win.
      For Each item As CacheItem In (From ci As CacheItem In CacheItemList Select ci Order By ci.ExpiryDateTime Descending)

        ' Both branches accept an entry only when ExactMatch holds for the IDs, so a truncated
        ' result is reused just like a complete one.
        If item.IsMaxRows Then 'use the cache whether queried for maxrows or not
          If Not GeneralHelpers.ExactMatch(item.ProjectQualityID, ProjectQualityID) Then
            Continue For
          End If
          cacheItem = item
          Exit For
        Else
          If GeneralHelpers.ExactMatch(item.ProjectQualityID, ProjectQualityID) Then
            cacheItem = item
            Exit For
          End If
        End If
      Next

      If cacheItem.MasterData Is Nothing Then

        ' The current time in ticks becomes this entry's ID, which CacheExists looks up.
        cacheItem.CacheItemID = Now.Ticks
        ' Timeout, cache lifetime and row limit are looked up per procedure.
        cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectQuality)
        cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectQuality)
        cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectQuality)

        Dim conn As New Connection
        Dim SQLcmd As SqlCommand
        Dim SQLda As New SqlDataAdapter
        Dim dt As New DataTable
        Dim sqlStartTicks As Long = Now.Ticks

        ' The parameter values are stored on the item as well as being sent with the command.
        cacheItem.Parameters = cacheItem.SQLParameters

        Try

          RENNONOR.ShowDALHourGlass?()

          ' A failed open becomes an exception with the connection error, so it is handled by the
          ' general catch below.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If
          SQLcmd = New SqlCommand With {.Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheItem.QueryTimeout,
              .CommandText = cacheItem.ProcName}
          ' The SQLParameters getter builds a new list on each read, so the command gets its own
          ' parameter objects.
          SQLcmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
          SQLda.SelectCommand = SQLcmd

          ' Notifications, index upkeep and constraint checks are paused while rows load, then
          ' applied once at the end.
          dt.BeginLoadData()
          SQLda.Fill(dt)
          dt.EndLoadData()

          ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and only the first 500 rows
          ' are kept. If MaxRows is Nothing, the comparison is not True, so nothing is cut.
          If dt.Rows.Count > cacheItem.MaxRows Then
            cacheItem.IsMaxRows = True
            dt = dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
          End If
          cacheItem.MasterData = dt
          ' Only a successful fill reaches this line, so failed queries are never cached.
          CacheItemList.Add(cacheItem)
          ' Finalise takes a SqlException and any other exception in separate slots, so the two
          ' catches pass the error in different positions.
          cacheItem.Finalise(connFailureMessage, sqlStartTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          cacheItem.Finalise(connFailureMessage, sqlStartTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          cacheItem.Finalise(connFailureMessage, sqlStartTicks, Nothing, ex, Nothing, False)
        Finally
          ' The connection and adapter are released whether the fill succeeded or threw.
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          SQLda.Dispose()
        End Try

        ' A failed load returns at once, skipping the max-rows handling.
        If Not cacheItem.Success Then Return cacheItem

      End If

      ' The row-limit handler runs for truncated results, whether fresh or from the cache, and
      ' only when it has been assigned.
      If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?(cacheItem)
      Return cacheItem

    Finally
      ' Runs on every exit, including cache hits and the early return, where the hourglass was
      ' never shown.
      RENNONOR.HideDALHourGlass?()
    End Try

  End Function 'Get


  Public Function Save(
                      AssessmentNotes As String,
                      CommsQualityRatingID As Integer?,
                      PaperQualityRatingID As Integer?,
                      ProjectQualityID As Integer?,
                      WorkQualityRatingID As Integer?
                     ) As ProcResult

    Dim SqlParameter As New List(Of SqlParameter)
    Dim connFailureMessage As String = Nothing


    RENNONOR.LastActivityDateTime = Now


    Try
      SqlParameter.Add(ParameterHelper.CreateParameter("AssessmentNotes", SqlDbType.VarChar, ParameterDirection.Input, AssessmentNotes))
      SqlParameter.Add(ParameterHelper.CreateParameter("CommsQualityRatingID", SqlDbType.Int, ParameterDirection.Input, CommsQualityRatingID))
      SqlParameter.Add(ParameterHelper.CreateParameter("PaperQualityRatingID", SqlDbType.Int, ParameterDirection.Input, PaperQualityRatingID))
      ' The procedure writes the saved record's ID back into this parameter, and it is read after
      ' execution.
      SqlParameter.Add(ParameterHelper.CreateParameter("ProjectQualityID", SqlDbType.Int, ParameterDirection.InputOutput, ProjectQualityID))
      SqlParameter.Add(ParameterHelper.CreateParameter("WorkQualityRatingID", SqlDbType.Int, ParameterDirection.Input, WorkQualityRatingID))

      ' The timeout for this procedure is looked up separately when the command is built below.
      Dim ProcResult As New ProcResult With {.ProcName = "usp_SaveProjectQuality", .RootName = "ProjectQuality", .Parameters = SqlParameter, .ProcType = Constants.Enums.ProcType.SAVE}

      RENNONOR.ShowDALHourGlass?()

      Dim conn As New Connection
      Dim SQLcmd As SqlCommand

      Dim sqlStartTicks As Long = Now.Ticks

      Try

        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        End If
        SQLcmd = New SqlCommand With {.Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProjectQuality),
              .CommandText = ProcResult.ProcName}
        SQLcmd.Parameters.AddRange(SqlParameter.ToArray)
        SQLcmd.ExecuteNonQuery()

        ' A null ID turns a run that otherwise succeeded into a failed result, instead of a result
        ' whose ReturnValue is Nothing.
        If SQLcmd.Parameters("@ProjectQualityID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ProjectQualityID")
        ' The boxed Integer from the parameter unboxes directly to Integer?.
        ProcResult.ReturnValue = DirectCast(SQLcmd.Parameters("@ProjectQualityID").Value, Integer?)
        ProcResult.Finalise(connFailureMessage, sqlStartTicks, Nothing, Nothing, Nothing, False)

      Catch ex As SqlException
        ProcResult.Finalise(connFailureMessage, sqlStartTicks, Nothing, Nothing, ex, False)
      Catch ex As Exception
        ProcResult.Finalise(connFailureMessage, sqlStartTicks, Nothing, ex, Nothing, False)
      Finally
        ' Caches are cleared whether the save succeeded or failed, before the connection is
        ' closed.
        CacheExpiry.ExpireSaveRelatedCache()
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try
      Return ProcResult
    Finally
      RENNONOR.HideDALHourGlass?()
    End Try

  End Function 'Save

End Class

Public Class CacheExpiry

  ''' <summary>
  ''' Clears every cache whose data may depend on project quality records, so the next Get on each
  ''' one goes back to the database.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()


    RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()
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
    ' Tells the rest of the program that the menu count needs to be refreshed, alongside clearing
    ' the count cache.
    RENNONOR.IsRefreshMenuCount = True
    RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
    RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
    RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
    RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
    RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()

  End Sub 'ExpireSaveRelatedCache

End Class 'CacheExpiry

''' <summary>
''' Filter for a project quality query: the ProjectQualityID both selects rows and is the key Get
''' uses to match cached entries.
''' </summary>
Public Class CacheItem : Inherits TELRAREL.Common.DAL.Framework.CacheItem

  Public Property ProjectQualityID As Integer?

  ''' <summary>
  ''' Built anew on every read from the current ProjectQualityID, so changing the property changes
  ''' the next list.
  ''' </summary>
  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("ProjectQualityID", SqlDbType.Int, ParameterDirection.Input, ProjectQualityID)
      }
    End Get
  End Property

  ''' <summary>
  ''' A separate list holding the same parameters as SQLParameters.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim retVal As New List(Of SqlParameter)
      retVal.AddRange(SQLParameters)
      Return retVal
    End Get
  End Property

  ''' <summary>
  ''' Leaves ProjectQualityID as Nothing.
  ''' </summary>
  Public Sub New()
  End Sub

  Public Sub New(ProjectQualityID As Integer?)
    Me.ProjectQualityID = ProjectQualityID
  End Sub

End Class 'CacheItem

End Namespace 'TELRAREL.Common.DAL.Silos.ProjectQuality
