' Reads, saves and deletes timesheet records through stored procedures, and keeps read results in
' an in-memory cache held by each instance. Get first drops expired entries, then looks for a
' cached entry with the same TimesheetID. Only when none is found does it query usp_GetTimesheet
' and add the filled entry to CacheItemList. Save and Delete run their procedures directly and,
' whether they succeed or fail, clear the Timesheet and Timesheet_List caches through CacheExpiry,
' so the next Get reads fresh data. Every call stamps RENNONOR.LastActivityDateTime and shows and
' hides the hourglass callbacks, and errors raised while connecting or executing are passed to
' Finalise on the returned object instead of being thrown.
Option Explicit On
Option Strict On
Option Infer Off

Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Timesheet

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Thread-safe store of cached query results; BlockingCollection is backed by a queue by
    ''' default, so TryTake removes the oldest-added item first.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Timesheet"
    ''' <summary>
    ''' True only when exactly one cached entry has this CacheItemID, so zero or several matches
    ''' both give False; the IDs come from Now.Ticks taken at query time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a CacheItem whose MasterData holds the rows, either reused from the cache or freshly
    ''' queried, or a failed entry after Finalise when the query could not run.
    ''' </summary>
    Public Function [Get](Optional TimesheetID As Integer? = Nothing) As CacheItem

      ' Starts as a fresh, empty entry and is replaced below if a cached match is found.
      Dim cacheEntry As New CacheItem(TimesheetID)

      With cacheEntry
        .ProcName = "usp_GetTimesheet"
        .RootName = "Timesheet"
        .RootDisplayName = "Timesheet"
      End With
      Dim strError As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        'Remove expired cache items
        For n As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        'Find a matching cache item
        For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          If cachedItem.IsMaxRows Then
            If Not ExactMatch(cachedItem.TimesheetID, TimesheetID) Then Continue For
            cacheEntry = cachedItem
            Exit For
          End If
          If ExactMatch(cachedItem.TimesheetID, TimesheetID) Then
            cacheEntry = cachedItem
            Exit For
          End If
        Next

        ' Entries are only added to the list after MasterData is assigned, so a matched entry
        ' skips the query while a fresh entry runs it.
        If cacheEntry.MasterData Is Nothing Then

          'Set parameters
          With cacheEntry
            ' Ticks give each new query its own CacheItemID, which is the key that CacheExists
            ' looks up.
            .CacheItemID = Now.Ticks
            .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTimesheet)
            .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTimesheet)
            .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTimesheet)
          End With

          'Open a connection to the database
          Dim dbconn As New Connection
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable

          Dim dbCallStartTick As Long = Now.Ticks

          ' SQLParameters builds new SqlParameter objects on each read, so the list kept on the
          ' entry and the one added to the command below are distinct; SqlClient allows a
          ' SqlParameter to belong to only one command's collection.
          cacheEntry.Parameters = cacheEntry.SQLParameters

          Try

            RENNONOR.ShowDALHourGlass?.Invoke()

            If Not dbconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbconn.ConnectionError)

            cmd = New SqlCommand With {
              .Connection = dbconn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheEntry.QueryTimeout,
              .CommandText = cacheEntry.ProcName
            }
            cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
            da.SelectCommand = cmd

            ' BeginLoadData suspends notifications, index upkeep and constraint checks while Fill
            ' loads rows, and EndLoadData restores them.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            Dim recCount As Integer = dt.Rows.Count

            ' Rows beyond MaxRows are dropped and the entry is flagged; for example, MaxRows 500
            ' with 620 rows returned keeps the first 500. If MaxRows has no value the comparison
            ' yields Nothing and no truncation happens.
            If recCount > cacheEntry.MaxRows Then
              cacheEntry.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheEntry.MaxRows.Value).CopyToDataTable
            End If

            cacheEntry.MasterData = dt
            ' Added only after a successful fill, so a failed query never enters the cache.
            CacheItemList.Add(cacheEntry)

            'Finalise the number of records, whether success, and append to log
            cacheEntry.Finalise(strError, dbCallStartTick, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException
            cacheEntry.Finalise(strError, dbCallStartTick, Nothing, Nothing, ex, False)

          Catch ex As Exception
            cacheEntry.Finalise(strError, dbCallStartTick, Nothing, ex, Nothing, False)

          Finally
            ' Runs after both success and failure, so the connection and adapter are released on
            ' every path.
            dbconn?.CloseConn()
            dbconn.Dispose()
            da.Dispose()

          End Try

          ' Success is read after Finalise; a failed query returns at once and skips the max-rows
          ' handler, while the outer Finally still hides the hourglass.
          If Not cacheEntry.Success Then Return cacheEntry

        End If

        ' Fires for fresh and cached truncated entries alike, so the handler runs each time
        ' truncated data is returned.
        If cacheEntry.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)

      Finally
        ' Hides the hourglass on every exit, including cache hits where it was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

      Return cacheEntry
    End Function

    ''' <summary>
    ''' Saves one timesheet through usp_SaveTimesheet and returns a ProcResult whose ReturnValue is
    ''' the TimesheetID that the procedure writes back.
    ''' </summary>
    Public Function Save(ByVal CostCentreID As Integer?, ByVal ProjectID As Integer?, ByVal TeamMemberUID As Integer?, ByVal TimesheetDate As DateTime?, ByVal TimesheetHours As Decimal?, ByVal TimesheetID As Integer?, ByVal TimesheetTypeID As Integer?, ByVal TimesheetSubTypeID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

      Dim oParameterList As New List(Of Microsoft.Data.SqlClient.SqlParameter)
      Dim pr As ProcResult
      Dim strError As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        'Load parameters
        oParameterList.Add(ParameterHelper.CreateParameter("CostCentreID", Data.SqlDbType.Int, Data.ParameterDirection.Input, CostCentreID))
        oParameterList.Add(ParameterHelper.CreateParameter("ProjectID", Data.SqlDbType.Int, Data.ParameterDirection.Input, ProjectID))
        oParameterList.Add(ParameterHelper.CreateParameter("TeamMemberUID", Data.SqlDbType.Int, Data.ParameterDirection.Input, TeamMemberUID))
        oParameterList.Add(ParameterHelper.CreateParameter("TimesheetDate", Data.SqlDbType.Date, Data.ParameterDirection.Input, TimesheetDate))
        oParameterList.Add(ParameterHelper.CreateParameter("TimesheetHours", Data.SqlDbType.Decimal, Data.ParameterDirection.Input, TimesheetHours))
        ' InputOutput lets the procedure write the saved row's key back into this parameter, which
        ' is read after ExecuteNonQuery.
        oParameterList.Add(ParameterHelper.CreateParameter("TimesheetID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, TimesheetID))
        oParameterList.Add(ParameterHelper.CreateParameter("TimesheetTypeID", Data.SqlDbType.Int, Data.ParameterDirection.Input, TimesheetTypeID))
        oParameterList.Add(ParameterHelper.CreateParameter("TimesheetSubTypeID", Data.SqlDbType.Int, Data.ParameterDirection.Input, TimesheetSubTypeID))


        'Set parameters
        pr = New ProcResult With {
          .ProcName = "usp_SaveTimesheet",
          .RootName = "Timesheet",
          .Parameters = oParameterList,
          .ProcType = ProcType.SAVE
        }

        'Start the DB call
        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim dbconn As New Connection
        Dim cmd As SqlCommand
        Dim procCallStartTick As Long = Now.Ticks

        Try

          If Not dbconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbconn.ConnectionError)

          cmd = New SqlCommand With {
            .Connection = dbconn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTimesheet),
            .CommandText = pr.ProcName
          }
          cmd.Parameters.AddRange(oParameterList.ToArray)
          ' After execution the output TimesheetID must be non-null; a DBNull raises an exception
          ' that the general Catch turns into a failed result. The DirectCast to Integer? succeeds
          ' when the returned value is a boxed Integer.
          cmd.ExecuteNonQuery()

          'Check ALL non input parameters have been initialised - no need to do this for saves as the primary key is always returned
          If cmd.Parameters("@TimesheetID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TimesheetID")

          'Get the new PK value
          pr.ReturnValue = DirectCast(cmd.Parameters("@TimesheetID").Value, Integer?)

          pr.Finalise(strError, procCallStartTick, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          pr.Finalise(strError, procCallStartTick, Nothing, Nothing, ex, False)

        Catch ex As Exception
          pr.Finalise(strError, procCallStartTick, Nothing, ex, Nothing, False)

        Finally
          ' Clears the Timesheet and Timesheet_List caches even when the save failed, so stale
          ' rows are dropped on either outcome.
          CacheExpiry.ExpireSaveRelatedCache()
          dbconn?.CloseConn()
          dbconn.Dispose()
        End Try

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

      Return pr

    End Function

    ''' <summary>
    ''' Deletes one timesheet via usp_DeleteTimesheet; unlike Save it reads no output parameter, so
    ''' success rests only on ExecuteNonQuery not throwing.
    ''' </summary>
    Public Function Delete(ByVal TimesheetID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

      Dim oParameterList As New List(Of Microsoft.Data.SqlClient.SqlParameter)
      Dim pr As ProcResult
      Dim strError As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        'Load parameters
        oParameterList.Add(ParameterHelper.CreateParameter("TimesheetID", Data.SqlDbType.Int, Data.ParameterDirection.Input, TimesheetID))


        'Set parameters
        pr = New ProcResult With {
          .ProcName = "usp_DeleteTimesheet",
          .RootName = "Timesheet",
          .Parameters = oParameterList,
          .ProcType = ProcType.DELETE
        }

        'Start the DB call
        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim dbconn As New Connection
        Dim cmd As SqlCommand
        Dim procCallStartTick As Long = Now.Ticks

        Try

          If Not dbconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbconn.ConnectionError)

          cmd = New SqlCommand With {
            .Connection = dbconn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTimesheet),
            .CommandText = pr.ProcName
          }
          cmd.Parameters.AddRange(oParameterList.ToArray)
          cmd.ExecuteNonQuery()

          pr.Finalise(strError, procCallStartTick, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          pr.Finalise(strError, procCallStartTick, Nothing, Nothing, ex, False)

        Catch ex As Exception
          pr.Finalise(strError, procCallStartTick, Nothing, ex, Nothing, False)

        Finally
          ' Clears the same caches as Save, on both success and failure.
          CacheExpiry.ExpireDeleteRelatedCache()
          dbconn?.CloseConn()
          dbconn.Dispose()
        End Try

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

      Return pr

    End Function

  End Class

End Namespace
