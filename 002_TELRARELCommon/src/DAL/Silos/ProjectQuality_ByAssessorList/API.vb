' Serves project quality by assessor rows for an optional date range, reusing an in-memory cache
' before calling the stored procedure. Each Get call first prunes expired entries from
' CacheItemList, then looks for a live entry whose DateFrom and DateTo pass ExactMatch, trying the
' latest ExpiryDateTime first. On a miss it reads the timeout, expiry and row limit for the
' procedure, fills a DataTable, trims it to the row limit, and caches the item before finalising
' it. The busy indicator shown during the query is hidden on every exit path.
Imports System.Collections.Concurrent
Imports RalnoRo.enums
Imports RalnoRo.userService.constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectQuality_ByAssessorList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance; an entry stays until a later Get finds its
    ''' ExpiryDateTime has passed.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProjectQuality_ByAssessorList"

    ''' <summary>
    ''' True only when exactly one cached entry carries this id; ids are clock ticks taken when an
    ''' entry is fetched.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Returns either a cached item or a freshly fetched one; a failed fetch is returned without
    ''' the max-rows handler running.
    ''' </summary>
    Public Function [Get](
       Optional ByVal DateFrom As Date? = Nothing,
       Optional ByVal DateTo As Date? = Nothing) As CacheItem

        ' Built from the request up front, so it carries the values to match against and, on a
        ' miss, becomes the item that is fetched and cached.
        Dim item As CacheItem = New CacheItem(DateFrom, DateTo) With {.ProcName = "usp_GetProjectQuality_ByAssessorList", .RootName = "ProjectQuality_ByAssessorList", .RootDisplayName = "ProjectQuality_ByAssessorList"}
        Dim errorText As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' delete stale caches
            For n = 1 To CacheItemList.Count
                ' The loop runs for the count taken at its start, so each entry is taken once;
                ' only entries whose ExpiryDateTime is still ahead of now go back in, and expired
                ' ones drop out.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' check the cache
            For Each CachedItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
                ' Entries are scanned latest expiry first, so when two entries match, the one with
                ' the later ExpiryDateTime wins.
                If CachedItem.IsMaxRows Then
                    If NOT ExactMatch(CachedItem.DateFrom, DateFrom) Then Continue For
                    If NOT ExactMatch(CachedItem.DateTo, DateTo) Then Continue For
                    item = CachedItem
                    Exit For
                Else    ' does exist
                    If NOT ExactMatch(CachedItem.DateFrom, DateFrom) Then Continue For
                    If NOT ExactMatch(CachedItem.DateTo, DateTo) Then Continue For
                    item = CachedItem
                    Exit For
                End If
            Next

            ' get from database cache doesn't exist
            If item.MasterData Is Nothing Then

                ' Reached only on a miss, because cached entries were given MasterData before
                ' being added.
                item.CacheItemID = System.DateTime.Now.Ticks
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectQuality_ByAssessorList)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectQuality_ByAssessorList)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectQuality_ByAssessorList)

                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adp As New SqlClient.SqlDataAdapter
                Dim ds As New DataTable
                Dim executionId As Long = DateTime.Now.Ticks
                Dim rowcount As Integer

                ' SQLParameters builds a new list on each read, so the list kept on the item and
                ' the one handed to the command below come from separate reads.
                item.Parameters = item.SQLParameters
                Try
                    ' ...moved from above the try because this fucking thing was not in the try any way!
                    RENNONOR.ShowDALHourGlass?.Invoke()


                    ' A failed open becomes an exception carrying ConnectionError, which the
                    ' general catch hands to Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd = New SqlClient.SqlCommand
                    With cmd
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = item.QueryTimeout
                        .CommandText = item.ProcName
                        .Parameters.AddRange(item.SQLParameters.ToArray)
                    End With
                    adp.SelectCommand = cmd

                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' during Fill; a constraint failure raised by EndLoadData lands in the general
                    ' catch.
                    ds.BeginLoadData()
                    adp.Fill(ds)
                    ds.EndLoadData()

                    rowcount = ds.Rows.Count

                    ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and only
                    ' the first 500 rows are kept; when MaxRows has no value, the comparison is
                    ' not True and nothing is trimmed.
                    If rowcount > item.MaxRows Then
                        item.IsMaxRows = True
                        ds = ds.AsEnumerable().Take(item.MaxRows.Value).CopyToDataTable
                    End If

                    item.MasterData = ds
                    ' The item is cached before Finalise runs, with MasterData already set.
                    CacheItemList.Add(item)
                    item.Finalise(errorText, executionId)

                Catch ex As SqlClient.SqlException
                    ' SqlException is caught ahead of the general handler because it derives from
                    ' Exception; each kind goes to its own optional argument of Finalise.
                    item.Finalise(errorText, executionId,,,ex)
                Catch ex As Exception
                    item.Finalise(errorText, executionId,,ex)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adp.Dispose()

                End Try

                ' Returning here skips the max-rows handler for failed fetches, while the outer
                ' Finally still hides the hourglass.
                If Not item.Success Then Return item
            End If

            If item.IsMaxRows Then
                ' Raised for trimmed data whether it came from the database or the cache.
                RENNONOR.HandleDALIsMaxRows?.Invoke(item)
            End If

            Return item

        Finally
            ' Also runs on cache hits, where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function


End Class


End Namespace
