' Reads, saves and deletes team leave records through stored procedures, and keeps read results in
' an in-memory cache. Get first drops expired entries and then reuses the matching cached item
' whose TeamLeaveID key has the latest expiry. It queries the database only when no entry matches,
' and adds the new result to CacheItemList. Save and Delete each open their own connection, run
' one procedure and record the outcome through ProcResult.Finalise, then clear this cache and
' several related ones through CacheExpiry. Every public method stamps LastActivityDateTime, and
' an outer Finally always invokes the hide-hourglass callback.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TeamLeave

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe store of the results fetched by Get; CacheExpiry empties it completely after any
    ''' save or delete.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TeamLeave"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one entry carries the id, so both a missing id and a duplicated
        ' id give False.
        Return (From item In CacheItemList Where item.CacheItemID = id Select item).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Nothing for TeamLeaveID is a key of its own: ExactMatch compares it against cached keys, and
    ''' the procedure parameter is built from it like any other value.
    ''' </summary>
    Public Function [Get](Optional ByVal TeamLeaveID As Integer? = Nothing) As CacheItem
      'This is a cached procedure

      Dim returnCache As CacheItem = New CacheItem(TeamLeaveID)
      returnCache.ProcName = "usp_GetTeamLeave"
      returnCache.RootName = "TeamLeave"
      returnCache.RootDisplayName = "TeamLeave"

      Dim ErrorString As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        'Expire cache
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          ' Count is read once when the loop starts, so each entry present at that moment is taken
          ' once. It is put back only if its expiry is still in the future, so three entries with
          ' one expired leave two after the loop.
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        ' Sorting by expiry descending makes the matching entry with the latest expiry win. Both
        ' branches match the same way, so IsMaxRows does not change which entry is chosen.
        For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
          If item.IsMaxRows Then
            If ExactMatch(item.TeamLeaveID, TeamLeaveID) Then
              returnCache = item
              Exit For
            End If
          Else
            If ExactMatch(item.TeamLeaveID, TeamLeaveID) Then
              returnCache = item
              Exit For
            End If
          End If
        Next

        ' Entries get MasterData before they are added to the list, so Nothing here means no entry
        ' matched and returnCache is still the new item.
        If returnCache.MasterData Is Nothing Then

          ' The tick count becomes the id that CacheExists searches for.
          returnCache.CacheItemID = DateTime.Now.Ticks
          returnCache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTeamLeave)
          returnCache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTeamLeave)
          returnCache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTeamLeave)

          Dim cn As New Connection
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim StartTicks As Long = DateTime.Now.Ticks

          ' SQLParameters builds a fresh list on every read, so the list recorded here and the one
          ' added to the command hold separate parameter objects.
          returnCache.Parameters = returnCache.SQLParameters

          Try

            RENNONOR.ShowDALHourGlass?.Invoke()

            If Not (cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
              Throw New Exception(cn.ConnectionError)
            End If

            cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = returnCache.QueryTimeout, .CommandText = returnCache.ProcName}
            cmd.Parameters.AddRange(returnCache.SQLParameters.ToArray)

            da.SelectCommand = cmd

            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            ' With MaxRows 500 and 501 rows returned, the table is cut to its first 500 rows and
            ' IsMaxRows is set. If MaxRows has no value, the nullable comparison is not True and
            ' nothing is trimmed.
            If dt.Rows.Count > returnCache.MaxRows Then
              returnCache.IsMaxRows = True
              'Remove the last item which will be an extra record
              dt = dt.AsEnumerable.Take(returnCache.MaxRows.Value).CopyToDataTable
            End If

            returnCache.MasterData = dt
            ' Only a fill that completed reaches this line, so a failed query is never cached and
            ' runs again on the next call.
            CacheItemList.Add(returnCache)

            returnCache.Finalise(ErrorString, StartTicks)

          Catch ex As SqlException

            ' SQL errors and other exceptions go to different argument positions of Finalise,
            ' which records the failure on the item instead of throwing.
            returnCache.Finalise(ErrorString, StartTicks, , , ex)

          Catch ex As Exception

            returnCache.Finalise(ErrorString, StartTicks, , ex)

          Finally

            If (cn IsNot Nothing) Then
              cn.CloseConn()
            End If
            cn.Dispose()
            da.Dispose()

          End Try

          ' A failed item is returned at once, and the max-rows callback is skipped.
          If Not returnCache.Success Then
            Return returnCache
          End If

        End If

        ' Runs for cached and fresh items alike, so a truncated result fires the callback each
        ' time it is served.
        If returnCache.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(returnCache)
        End If

        Return returnCache

      Finally
        ' Runs on every exit, even when the result came from the cache and the show callback was
        ' never invoked.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Public Function Save(ByVal FromDate As Date?, ByVal LeaveTypeID As Integer?, ByVal RequestDate As Date?, ByVal TeamLeaveID As Integer?, ByVal TeamMemberUID As Integer?, ByVal ToDate As Date?, ByVal LeaveYear As Integer?, ByVal TeamHolidayID As Integer?, ByVal NoOfHours As Decimal?) As ProcResult

      Dim SQLParameters As New List(Of SqlParameter)
      Dim ErrorString As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        SQLParameters.Add(ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate))
        SQLParameters.Add(ParameterHelper.CreateParameter("LeaveTypeID", SqlDbType.Int, ParameterDirection.Input, LeaveTypeID))
        SQLParameters.Add(ParameterHelper.CreateParameter("RequestDate", SqlDbType.Date, ParameterDirection.Input, RequestDate))
        ' InputOutput lets the procedure write the saved record's id back into this parameter,
        ' which is read after execution.
        SQLParameters.Add(ParameterHelper.CreateParameter("TeamLeaveID", SqlDbType.Int, ParameterDirection.InputOutput, TeamLeaveID))
        SQLParameters.Add(ParameterHelper.CreateParameter("TeamMemberUID", SqlDbType.Int, ParameterDirection.Input, TeamMemberUID))
        SQLParameters.Add(ParameterHelper.CreateParameter("ToDate", SqlDbType.Date, ParameterDirection.Input, ToDate))
        SQLParameters.Add(ParameterHelper.CreateParameter("LeaveYear", SqlDbType.Int, ParameterDirection.Input, LeaveYear))
        SQLParameters.Add(ParameterHelper.CreateParameter("TeamHolidayID", SqlDbType.Int, ParameterDirection.Input, TeamHolidayID))
        SQLParameters.Add(ParameterHelper.CreateParameter("NoOfHours", SqlDbType.Decimal, ParameterDirection.Input, NoOfHours))

        Dim returnProcResult As New ProcResult With {.ProcName = "usp_SaveTeamLeave", .RootName = "TeamLeave", .Parameters = SQLParameters, .ProcType = Constants.Enums.ProcType.SAVE}

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim cn As New Connection
        Dim cmd As SqlCommand
        Dim StartTicks As Long = DateTime.Now.Ticks

        Try

          If Not (cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
            Throw New Exception(cn.ConnectionError)
          End If

          cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTeamLeave), .CommandText = returnProcResult.ProcName}
          cmd.Parameters.AddRange(SQLParameters.ToArray)
          cmd.ExecuteNonQuery()

          ' The lookup by "@TeamLeaveID" relies on CreateParameter giving the parameter that
          ' prefixed name. A DBNull result becomes an exception, so Finalise records a failure
          ' instead of a success with no id.
          If cmd.Parameters("@TeamLeaveID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for TeamLeaveID")
          End If
          returnProcResult.ReturnValue = cmd.Parameters("@TeamLeaveID").Value
          returnProcResult.Finalise(ErrorString, StartTicks)

        Catch ex As SqlException

          returnProcResult.Finalise(ErrorString, StartTicks, , , ex)

        Catch ex As Exception

          returnProcResult.Finalise(ErrorString, StartTicks, , ex)

        Finally

          ' Runs whether or not the save succeeded, so any later Get reloads from the database
          ' after every save attempt.
          CacheExpiry.ExpireSaveRelatedCache()

          If (cn IsNot Nothing) Then
            cn.CloseConn()
          End If
          cn.Dispose()

        End Try

        Return returnProcResult

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Public Function Delete(ByVal TeamLeaveID As Integer?) As ProcResult

      Dim SQLParameters As New List(Of SqlParameter)
      Dim ErrorString As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        SQLParameters.Add(ParameterHelper.CreateParameter("TeamLeaveID", SqlDbType.Int, ParameterDirection.Input, TeamLeaveID))

        Dim returnProcResult As New ProcResult With {.ProcName = "usp_DeleteTeamLeave", .RootName = "TeamLeave", .Parameters = SQLParameters, .ProcType = Constants.Enums.ProcType.DELETE}

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim cn As New Connection
        Dim cmd As SqlCommand
        Dim StartTicks As Long = DateTime.Now.Ticks

        Try

          If Not (cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
            Throw New Exception(cn.ConnectionError)
          End If

          cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTeamLeave), .CommandText = returnProcResult.ProcName}
          cmd.Parameters.AddRange(SQLParameters.ToArray)
          cmd.ExecuteNonQuery()

          returnProcResult.Finalise(ErrorString, StartTicks)

        Catch ex As SqlException

          returnProcResult.Finalise(ErrorString, StartTicks, , , ex)

        Catch ex As Exception

          returnProcResult.Finalise(ErrorString, StartTicks, , ex)

        Finally

          ' As with Save, the caches are cleared even when the delete failed.
          CacheExpiry.ExpireDeleteRelatedCache()

          If (cn IsNot Nothing) Then
            cn.CloseConn()
          End If
          cn.Dispose()

        End Try

        Return returnProcResult

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  ''' <summary>
  ''' Empties every entry of the listed data layer caches, including this silo's own TeamLeave
  ''' cache. The save and delete lists are identical, so a change to one may need repeating in the
  ''' other.
  ''' </summary>
  Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()

      RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
      RENNONOR.DataLayer.TeamLeave.CacheItemList.Clear()
      RENNONOR.DataLayer.TeamLeave_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TeamLeaveAllowance.CacheItemList.Clear()
      RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()

    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()

      RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
      RENNONOR.DataLayer.TeamLeave.CacheItemList.Clear()
      RENNONOR.DataLayer.TeamLeave_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TeamLeaveAllowance.CacheItemList.Clear()
      RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()

    End Sub

  End Class

  ''' <summary>
  ''' Cache entry keyed by TeamLeaveID. Get compares this key to find a reusable entry and builds
  ''' the procedure parameters from it.
  ''' </summary>
  Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Procedure Parameters"

    Public Property TeamLeaveID As Integer?

    ''' <summary>
    ''' Built anew on each read, because a SqlParameter can belong to only one command's parameter
    ''' collection at a time.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim p As New List(Of SqlParameter)
        p.Add(ParameterHelper.CreateParameter("TeamLeaveID", SqlDbType.Int, ParameterDirection.Input, TeamLeaveID))
        Return p
      End Get
    End Property

    ''' <summary>
    ''' Copy of SQLParameters, so each read also yields new parameter objects.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim p As New List(Of SqlParameter)
        p.AddRange(SQLParameters)
        Return p
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Implicitly calls the parameterless base constructor before setting the key.
    ''' </summary>
    Public Sub New(ByVal TeamLeaveID As Integer?)
      Me.TeamLeaveID = TeamLeaveID
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Upper-case column name constants for team leave data, including APPROVEDBYUID and LOCATIONID,
  ''' which Save does not send.
  ''' </summary>
  Public Module Fields

    Public APPROVEDBYUID As String = "APPROVEDBYUID"
    Public FROMDATE As String = "FROMDATE"
    Public LEAVETYPEID As String = "LEAVETYPEID"
    Public REQUESTDATE As String = "REQUESTDATE"
    Public TEAMLEAVEID As String = "TEAMLEAVEID"
    Public TEAMMEMBERUID As String = "TEAMMEMBERUID"
    Public TODATE As String = "TODATE"
    Public TEAMHOLIDAYID As String = "TEAMHOLIDAYID"
    Public LEAVEYEAR As String = "LEAVEYEAR"
    Public LOCATIONID As String = "LOCATIONID"
    Public NOOFHOURS As String = "NOOFHOURS"

  End Module

End Namespace
