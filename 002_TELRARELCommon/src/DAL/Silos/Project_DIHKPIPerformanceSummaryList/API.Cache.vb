' Serves the DIHKPI performance summary list from an in-memory cache and runs its stored procedure
' on a miss. Get first drops expired items, then looks for a cached item whose filters all match
' exactly, trying the latest expiry first. On a miss it reads the timeout, expiry and row cap from
' RENNONOR.DataLayer, fills a DataTable through a Connection opened with the held credentials,
' caps the rows, caches the item and calls Finalise. Hourglass callbacks are shown during the
' fetch and always hidden at the end, and a capped result also triggers a max-rows callback.
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Project_DIHKPIPerformanceSummaryList
Public Class API
    ''' <summary>
    ''' Used only to open a connection when Get has to fetch.
    ''' </summary>
    ReadOnly _appDbCredentials As AppDBCredentials
    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' One collection per API instance; items stay between Get calls until they expire, and
    ''' BlockingCollection allows TryTake and Add from several threads.
    ''' </summary>
    Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName() As String = "Project_DIHKPIPerformanceSummaryList"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID; no match or duplicates give
            ' False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' An omitted HasNoParentProject is Nothing, which for Boolean is False. Returns a cached item,
    ''' a newly fetched one, or an entry whose Success is false.
    ''' </summary>
    Public Function [Get](Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional OfficeID As Integer? = Nothing, Optional WorkflowTypeID As Integer? = Nothing, Optional ProjectComplexityID As Integer? = Nothing, Optional HasNoParentProject As Boolean = Nothing, Optional OfficeID_ServiceLineID As Integer? = Nothing) As CacheItem
        '
        Dim result As CacheItem = Nothing
        ' Starts as a fresh item with the procedure name set; a cache hit replaces it with the
        ' cached candidate.
        Dim entry As New CacheItem(DateFrom, DateTo, OfficeID, WorkflowTypeID, ProjectComplexityID, HasNoParentProject, OfficeID_ServiceLineID)
        entry.ProcName = "usp_GetProject_DIHKPIPerformanceSummaryList"
        entry.RootName = "Project_DIHKPIPerformanceSummaryList"
        entry.RootDisplayName = "Project_DIHKPIPerformanceSummaryList"
        '
        Dim APIDebugMemo As String = Nothing
        '
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            '
            ' Clear out expired data.
            '
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' The loop bound is read once, so with the default queue backing each item is
                ' taken once and put back only if it has not yet expired: three items with one
                ' expired leave two.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next
            '
            ' Now look for a match.
            '
            For Each candidate As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Both branches accept a candidate only when all seven filter values match
                ' exactly, so a row-capped item is reused only for the same query.
                If candidate.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(candidate.DateFrom, DateFrom) OrElse _
                        Not GeneralHelpers.ExactMatch(candidate.DateTo, DateTo) OrElse _
                        Not GeneralHelpers.ExactMatch(candidate.OfficeID, OfficeID) OrElse _
                        Not GeneralHelpers.ExactMatch(candidate.WorkflowTypeID, WorkflowTypeID) OrElse _
                        Not GeneralHelpers.ExactMatch(candidate.ProjectComplexityID, ProjectComplexityID) OrElse _
                        Not GeneralHelpers.ExactMatch(candidate.HasNoParentProject, HasNoParentProject) OrElse _
                        Not GeneralHelpers.ExactMatch(candidate.OfficeID_ServiceLineID, OfficeID_ServiceLineID) Then
                        Continue For
                    Else
                        entry = candidate
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(candidate.DateFrom, DateFrom) AndAlso _
                        GeneralHelpers.ExactMatch(candidate.DateTo, DateTo) AndAlso _
                        GeneralHelpers.ExactMatch(candidate.OfficeID, OfficeID) AndAlso _
                        GeneralHelpers.ExactMatch(candidate.WorkflowTypeID, WorkflowTypeID) AndAlso _
                        GeneralHelpers.ExactMatch(candidate.ProjectComplexityID, ProjectComplexityID) AndAlso _
                        candidate.HasNoParentProject = HasNoParentProject AndAlso _
                        GeneralHelpers.ExactMatch(candidate.OfficeID_ServiceLineID, OfficeID_ServiceLineID) Then
                        entry = candidate
                        Exit For
                    End If

                End If
            Next
            '
            If entry.MasterData Is Nothing Then
                '
                ' We will have to create this cache item.
                '
                entry.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry minutes and row cap are looked up per procedure through its enum
                ' value.
                entry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_DIHKPIPerformanceSummaryList)
                entry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_DIHKPIPerformanceSummaryList)
                entry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_DIHKPIPerformanceSummaryList)
                '
                ' Fetch the data.
                Dim oConnection As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                '
                Dim start As Long = DateTime.Now.Ticks
                ' Records the parameters on the entry; the command below gets its own list from
                ' another read of SQLParameters.
                entry.Parameters = entry.SQLParameters
                Try
                    ' Does nothing when no callback is set; the outer Finally hides it on every
                    ' exit.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open throws ConnectionError, which the general handler below passes
                    ' to Finalise rather than to the caller.
                    If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(oConnection.ConnectionError)
                    Else
                        cmd = New SqlCommand With {.Connection = oConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = entry.QueryTimeout, .CommandText = entry.ProcName}
                        cmd.Parameters.AddRange(entry.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        ' BeginLoadData turns off notifications and index upkeep while Fill adds
                        ' rows.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        '
                        ' We will cap the data to the defined Max Rows.
                        '
                        If dt.Rows.Count > entry.MaxRows Then
                            ' With MaxRows 500 and 730 rows, the first 500 are kept and the flag
                            ' makes HandleDALIsMaxRows fire now and on later cache hits. A MaxRows
                            ' of 0 with any rows leaves Take empty, so CopyToDataTable throws.
                            entry.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(entry.MaxRows).CopyToDataTable
                        End If
                        '
                        entry.MasterData = dt
                        '
                        CacheItemList.Add(entry)
                        ' Caching comes before Finalise, and a fetch that throws never reaches
                        ' Add, so failures are not cached; start lets Finalise time the call.
                        entry.Finalise(APIDebugMemo, start)
                    End If
                Catch ex As SqlException
                    ' SqlException goes in a different Finalise argument from other exceptions.
                    entry.Finalise(APIDebugMemo, start, Nothing, Nothing, ex)
                Catch ex As Exception
                    entry.Finalise(APIDebugMemo, start, Nothing, ex)
                Finally
                    ' Closes the connection and frees the adapter whether or not the fetch worked.
                    If Not oConnection Is Nothing Then oConnection.CloseConn()
                    oConnection.Dispose()
                    da.Dispose()
                End Try
                ' A failed entry is returned at once, skipping the max-rows callback.
                If Not entry.Success Then
                    result = entry
                    Return result
                End If
            End If
            '
            If entry.IsMaxRows Then
                ' Also fires on cache hits, because the capped flag stays on the cached item.
                RENNONOR.HandleDALIsMaxRows?.Invoke(entry)
            End If
            '
            result = entry
        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
        '
        Return result
        '
    End Function

End Class
End Namespace
