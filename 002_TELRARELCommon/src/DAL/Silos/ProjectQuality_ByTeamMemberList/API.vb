' Serves project quality by team member rows, filtered by job title group, parent user group, team
' member, location and date range, and reuses an in-memory cache before calling the stored
' procedure. Get prunes expired entries from CacheItemList, then scans the rest, latest
' ExpiryDateTime first, for one that matches the request. A full entry fetched without a
' TeamMemberUID may answer a request for any team member. On a miss it loads the settings for the
' procedure, fills and trims a DataTable, caches the item and finalises it. Successful results
' pass through ApplyLinq with the requested TeamMemberUID before being returned.
Imports System.Collections.Concurrent
Imports RalnoRo.enums
Imports RalnoRo.userService.constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectQuality_ByTeamMemberList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance; entries leave only when a later Get finds them
    ''' expired.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProjectQuality_ByTeamMemberList"

    ''' <summary>
    ''' True only when exactly one cached entry has this tick-based id.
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
    ''' Every argument is optional, and the same values decide both the cache match and, on a miss,
    ''' the procedure parameters.
    ''' </summary>
    Public Function [Get](
       Optional ByVal JobTitleGroupID As Integer? = Nothing,
       Optional ByVal ParentUserGroupID As Integer? = Nothing,
       Optional ByVal TeamMemberUID As Integer? = Nothing,
       Optional ByVal LocationID As Integer? = Nothing,
       Optional ByVal DateFrom As Date? = Nothing,
       Optional ByVal DateTo As Date? = Nothing) As CacheItem

        Dim item As CacheItem = New CacheItem(JobTitleGroupID, ParentUserGroupID, TeamMemberUID, LocationID, DateFrom, DateTo) With {.ProcName = "usp_GetProjectQuality_ByTeamMemberList", .RootName = "ProjectQuality_ByTeamMemberList", .RootDisplayName = "ProjectQuality_ByTeamMemberList"}
        Dim errorText As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' delete stale caches
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' One pass takes each entry present at the start and puts back only those not yet
                ' expired.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' check the cache
            For Each CachedItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
                ' A trimmed entry holds only its first MaxRows rows, so it is reused only when all
                ' six values pass ExactMatch, TeamMemberUID included.
                If CachedItem.IsMaxRows Then
                    If NOT ExactMatch(CachedItem.JobTitleGroupID, JobTitleGroupID) Then Continue For
                    If NOT ExactMatch(CachedItem.ParentUserGroupID, ParentUserGroupID) Then Continue For
                    If NOT ExactMatch(CachedItem.TeamMemberUID, TeamMemberUID) Then Continue For
                    If NOT ExactMatch(CachedItem.LocationID, LocationID) Then Continue For
                    If NOT ExactMatch(CachedItem.DateFrom, DateFrom) Then Continue For
                    If NOT ExactMatch(CachedItem.DateTo, DateTo) Then Continue For
                    item = CachedItem
                    Exit For
                Else    ' does exist
                    If NOT ExactMatch(CachedItem.JobTitleGroupID, JobTitleGroupID) Then Continue For
                    If NOT ExactMatch(CachedItem.ParentUserGroupID, ParentUserGroupID) Then Continue For
                    ' Example: for a full entry fetched with TeamMemberUID unset, a request for
                    ' TeamMemberUID 42 whose other five values match skips this check and reuses
                    ' the entry; an entry fetched for 7 must pass ExactMatch against 42.
                    If CachedItem.TeamMemberUID.HasValue AndAlso NOT ExactMatch(CachedItem.TeamMemberUID, TeamMemberUID) Then Continue For
                    If NOT ExactMatch(CachedItem.LocationID, LocationID) Then Continue For
                    If NOT ExactMatch(CachedItem.DateFrom, DateFrom) Then Continue For
                    If NOT ExactMatch(CachedItem.DateTo, DateTo) Then Continue For
                    item = CachedItem
                    Exit For
                End If
            Next

            ' get from database cache doesn't exist
            If item.MasterData Is Nothing Then

                ' Reached only on a miss; the new item keeps the requested TeamMemberUID, so it is
                ' cached as fetched for that member.
                item.CacheItemID = System.DateTime.Now.Ticks
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectQuality_ByTeamMemberList)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectQuality_ByTeamMemberList)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectQuality_ByTeamMemberList)

                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adp As New SqlClient.SqlDataAdapter
                Dim ds As New DataTable
                Dim executionId As Long = DateTime.Now.Ticks
                Dim rowcount As Integer

                ' SQLParameters is rebuilt on every read, so Parameters and the command's
                ' parameters come from separate reads.
                item.Parameters = item.SQLParameters
                Try
                    ' ...moved from above the try because this fucking thing was not in the try any way!
                    RENNONOR.ShowDALHourGlass?.Invoke()


                    ' A failed open throws with the ConnectionError text, which ends in the
                    ' general catch.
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

                    ds.BeginLoadData()
                    ' Load-data mode is on only around Fill; errors from EndLoadData are caught
                    ' below.
                    adp.Fill(ds)
                    ds.EndLoadData()

                    rowcount = ds.Rows.Count

                    ' Example: with MaxRows 1000 and 1200 rows returned, IsMaxRows becomes True
                    ' and 1000 rows are kept; a MaxRows with no value leaves the table whole.
                    If rowcount > item.MaxRows Then
                        item.IsMaxRows = True
                        ds = ds.AsEnumerable().Take(item.MaxRows.Value).CopyToDataTable
                    End If

                    item.MasterData = ds
                    ' Cached before Finalise, with MasterData set so later lookups treat it as a
                    ' hit.
                    CacheItemList.Add(item)
                    item.Finalise(errorText, executionId)

                Catch ex As SqlClient.SqlException
                    ' The SqlException catch must stay ahead of the Exception catch, or the
                    ' general one would take SQL errors.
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

                ' Failures return the raw item, skipping both the max-rows handler and ApplyLinq.
                If Not item.Success Then Return item
            End If

            If item.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(item)
            End If

            ' Cache hits and fresh fetches alike go through ApplyLinq with the requested
            ' TeamMemberUID, so a reused all-members entry is given the specific member asked for.
            Return item.ApplyLinq(TeamMemberUID)

        Finally
            ' Runs on every exit, including cache hits where the hourglass was not shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function


End Class


End Namespace
