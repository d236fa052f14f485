' Serves Project_DIHKPIPerformanceList data through an in-memory cache held by each API instance.
' Get drops expired entries, then searches the rest for an item whose data can answer the request.
' Only on a miss does it run the stored procedure, trim the result to the configured row limit and
' add the new item to the cache. Either way, the chosen item goes through ApplyLinq with the
' request's filters before it is returned, while RENNONOR's hourglass, max-rows and activity hooks
' are invoked around the work.
#Region " Imports "

Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
#End Region

Namespace DAL.Silos.Project_DIHKPIPerformanceList

#Region " API "

  Public Class API
#Region " Private Members "
    ''' <summary>
    ''' Used only when a cache miss opens a database connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by every Get on this instance. BlockingCollection defaults to a ConcurrentQueue, so
    ''' TryTake removes the oldest entry first.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Project_DIHKPIPerformanceList"
    ''' <summary>
    ''' Default indexer: api(id) is True only when exactly one cached item has that CacheItemID; no
    ''' match or two matches both give False.
    ''' </summary>
    Default Public Shadows ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDBCredentials As AppDBCredentials)
      _appDbCredentials = appDBCredentials
    End Sub

#End Region

    Public Function [Get](Optional DateFrom As Date? = Nothing,
                          Optional DateTo As Date? = Nothing,
                          Optional OfficeID As Integer? = Nothing,
                          Optional WorkflowTypeID As Integer? = Nothing,
                          Optional ProjectComplexityID As Integer? = Nothing,
                          Optional HasNoParentProject As Boolean = False,
                          Optional InHouseKPIReportStatusID As Integer? = Nothing,
                          Optional OfficeID_ServiceLineID As Integer? = Nothing
                         ) As CacheItem

      Dim newCacheItem = New CacheItem(DateFrom, DateTo, OfficeID, WorkflowTypeID, ProjectComplexityID, HasNoParentProject, InHouseKPIReportStatusID, OfficeID_ServiceLineID)
      newCacheItem.ProcName = "usp_GetProject_DIHKPIPerformanceList"
      newCacheItem.RootName = "Project_DIHKPIPerformanceList"
      newCacheItem.RootDisplayName = "Project_DIHKPIPerformanceList"
      Dim datasetName As String = Nothing

      ' Recorded on every call, hit or miss, before any cache work.
      RENNONOR.LastActivityDateTime = Date.Now

      Try
        '-- <expired entry cleanup>
        For n = 1 To CacheItemList.Count
          ' Takes each item once and re-adds only those whose expiry is still in the future, so
          ' expired items drop out and survivors move to the back of the queue. The loop bound is
          ' read once, at the start.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        '-- </expired entry cleanup>

        '-- <cache key determination>
        Dim itemFound As CacheItem = Nothing

        '-- Note : Need to be careful here not to match to a parent item which
        '.         had too many rows for caching, in that it will not include all records 
        '(the assumption is that we only ever trim RECENT queries - probably ok to assume).

        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' A trimmed item lacks the rows past the limit, so it is reused only when all eight
          ' filters match exactly; narrowing it further could miss matching rows that were cut
          ' off.
          If item.IsMaxRows Then
            If Not ExactMatch(item.DateFrom, DateFrom) OrElse
               Not ExactMatch(item.DateTo, DateTo) OrElse
               Not ExactMatch(item.OfficeID, OfficeID) OrElse
               Not ExactMatch(item.WorkflowTypeID, WorkflowTypeID) OrElse
               Not ExactMatch(item.ProjectComplexityID, ProjectComplexityID) OrElse
               Not ExactMatch(item.HasNoParentProject, HasNoParentProject) OrElse
               Not ExactMatch(item.InHouseKPIReportStatusID, InHouseKPIReportStatusID) OrElse
               Not ExactMatch(item.OfficeID_ServiceLineID, OfficeID_ServiceLineID) Then

              Continue For
            End If
            itemFound = item
            Exit For
          Else
            ' Both dates must be equal, and each other filter set on the item must equal the
            ' request, while an unset one accepts anything. For example, an item cached with
            ' OfficeID Nothing serves a request for OfficeID 5, but one cached for 5 does not
            ' serve 7. HasNoParentProject False on the item accepts either request value.
            If Not (ExactMatch(item.DateFrom, DateFrom) AndAlso ExactMatch(item.DateTo, DateTo) AndAlso
                  (Not item.OfficeID.HasValue OrElse ExactMatch(item.OfficeID, OfficeID)) AndAlso
                 (Not item.WorkflowTypeID.HasValue OrElse ExactMatch(item.WorkflowTypeID, WorkflowTypeID)) AndAlso
                 (Not item.ProjectComplexityID.HasValue OrElse ExactMatch(item.ProjectComplexityID, ProjectComplexityID)) AndAlso
                 (Not item.HasNoParentProject OrElse (item.HasNoParentProject = HasNoParentProject)) AndAlso
                 (Not item.InHouseKPIReportStatusID.HasValue OrElse ExactMatch(item.InHouseKPIReportStatusID, InHouseKPIReportStatusID)) AndAlso
                 (Not item.OfficeID_ServiceLineID.HasValue OrElse ExactMatch(item.OfficeID_ServiceLineID, OfficeID_ServiceLineID))) Then

              Continue For
            End If
            itemFound = item
            Exit For
          End If
        Next

        ' With no match, the fresh item built above, which has no MasterData yet, goes on to the
        ' database branch.
        If itemFound IsNot Nothing Then
          newCacheItem = itemFound
        End If
        '-- </cache key determination>

        '-- <is data cached?>
        If newCacheItem.MasterData Is Nothing Then

          '-- <not cached yet, so cache>
          newCacheItem.CacheItemID = Date.Now.Ticks
          ' Timeout, expiry minutes and row limit come from RENNONOR.DataLayer settings keyed by
          ' this procedure.
          newCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_DIHKPIPerformanceList)
          newCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_DIHKPIPerformanceList)
          newCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_DIHKPIPerformanceList)

          Dim con As Framework.Connection = New Framework.Connection()
          Dim cmd As SqlCommand
          Dim da As New SqlDataAdapter
          Dim dt As New DataTable
          Dim id As Long = Date.Now.Ticks

          newCacheItem.Parameters = newCacheItem.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open is raised as a general Exception carrying the connection's error text,
            ' so the second Catch handles it, not the SqlException one.
            If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(con.ConnectionError)

            cmd = New SqlCommand() With {.Connection = con.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newCacheItem.QueryTimeout, .CommandText = newCacheItem.ProcName}
            cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

            da.SelectCommand = cmd

            ' BeginLoadData suspends notifications and constraint checks while Fill loads rows;
            ' EndLoadData restores them.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            ' MaxRows is nullable; when it is Nothing the comparison yields Nothing, which If
            ' treats as False, so nothing is trimmed. With MaxRows 1000 and 1500 fetched rows, the
            ' first 1000 are kept and IsMaxRows is set.
            If dt.Rows.Count > newCacheItem.MaxRows Then
              newCacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(newCacheItem.MaxRows.Value).CopyToDataTable
            End If

            newCacheItem.MasterData = dt
            ' The item is in the cache before Finalise runs.
            CacheItemList.Add(newCacheItem)
            newCacheItem.Finalise(datasetName, id, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException
            ' SQL errors and other errors go to different Finalise argument positions; neither is
            ' rethrown.
            newCacheItem.Finalise(datasetName, id, Nothing, Nothing, ex, False)
          Catch ex As Exception
            newCacheItem.Finalise(datasetName, id, Nothing, ex, Nothing, False)
          Finally
            If con IsNot Nothing Then con.CloseConn()
            con.Dispose()
            da.Dispose()
          End Try

          ' An unsuccessful item is returned unfiltered, skipping the max-rows handler and
          ' ApplyLinq.
          If Not newCacheItem.Success Then
            Return newCacheItem
          End If
          '-- </not cached yet, so cache>

        End If
        '-- </is data cached?>

        If newCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)

        ' Passes every filter except the dates, because a matched item may have been cached with
        ' some of them unset; the dates already matched exactly.
        Return newCacheItem.ApplyLinq(OfficeID, WorkflowTypeID, ProjectComplexityID, HasNoParentProject, InHouseKPIReportStatusID, OfficeID_ServiceLineID)

      Finally
        ' Runs on every exit from Get, including cache hits where the hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

#End Region

End Namespace
