' Serves the project quality report list through an in-memory cache held by each API instance. Get
' first drops expired entries and then looks for a cached item whose parameters cover the request.
' Only on a miss does it run the stored procedure with the request's parameters, cap the rows at
' the configured limit and add the new item to the cache. Whichever item is chosen, ApplyLinq
' filters its rows by the requested IDs and returns a new item, so callers never receive the
' cached table itself.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectQuality_ReportList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' This store is shared by every Get call on this instance. Items are added only after their
    ''' MasterData is assigned, so every cached entry holds data.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProjectQuality_ReportList"
    ''' <summary>
    ''' This is true only when exactly one cached item has the given ID, and IDs are clock ticks
    ''' taken at load time.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional JobTitleGroupID As Integer? = Nothing, Optional ParentUserGroupID As Integer? = Nothing, Optional TeamMemberUID As Integer? = Nothing, Optional TeamRoleID As Integer? = Nothing, Optional LocationID As Integer? = Nothing, Optional CompletedByUID As Integer? = Nothing, Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing) As CacheItem

        ' On a cache hit this is replaced by the matching cached item. If no item matches, it
        ' keeps the request's parameters and no MasterData, and is loaded from the database below.
        Dim result As New CacheItem(JobTitleGroupID, ParentUserGroupID, TeamMemberUID, TeamRoleID, LocationID, CompletedByUID, DateFrom, DateTo)
        result.ProcName = "usp_GetProjectQuality_ReportList"
        result.RootName = "ProjectQuality_ReportList"
        result.RootDisplayName = "ProjectQuality_ReportList"
        Dim errLocation As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            'obsolete any items that have passed their expiry date
            For n = 1 To CacheItemList.Count
                ' The count is read once when the loop starts, and the collection's default queue
                ' takes from the front and adds at the back, so each item is examined once.
                ' Expired items are simply not put back.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'get master data
            For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
                ' Entries are checked newest expiry first. A truncated entry lacks the rows beyond
                ' the limit, so it can serve only a request with exactly the same eight
                ' parameters.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.JobTitleGroupID, JobTitleGroupID) AndAlso GeneralHelpers.ExactMatch(item.ParentUserGroupID, ParentUserGroupID) AndAlso GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) AndAlso GeneralHelpers.ExactMatch(item.TeamRoleID, TeamRoleID) AndAlso GeneralHelpers.ExactMatch(item.LocationID, LocationID) AndAlso GeneralHelpers.ExactMatch(item.CompletedByUID, CompletedByUID) AndAlso GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then
                        result = item
                        Exit For
                    End If
                ElseIf If(item.JobTitleGroupID Is Nothing, True, GeneralHelpers.ExactMatch(item.JobTitleGroupID, JobTitleGroupID)) AndAlso If(item.ParentUserGroupID Is Nothing, True, GeneralHelpers.ExactMatch(item.ParentUserGroupID, ParentUserGroupID)) AndAlso If(item.TeamMemberUID Is Nothing, True, GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID)) AndAlso If(item.TeamRoleID Is Nothing, True, GeneralHelpers.ExactMatch(item.TeamRoleID, TeamRoleID)) AndAlso If(item.LocationID Is Nothing, True, GeneralHelpers.ExactMatch(item.LocationID, LocationID)) AndAlso If(item.CompletedByUID Is Nothing, True, GeneralHelpers.ExactMatch(item.CompletedByUID, CompletedByUID)) AndAlso GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then
                    ' A complete entry can also serve narrower requests, because an ID that was
                    ' Nothing when the entry was loaded matches any requested value and ApplyLinq
                    ' then filters in memory. For example, an entry loaded with all IDs Nothing
                    ' and the same dates answers a request for LocationID 5. Dates must always
                    ' match exactly, since ApplyLinq never filters on them.
                    result = item
                    Exit For
                End If
            Next
            ' This is a cache miss, so the data is loaded from the database.
            If result.MasterData Is Nothing Then

                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectQuality_ReportList)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectQuality_ReportList)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectQuality_ReportList)
                Dim cn As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim timer_id As Long = Date.Now.Ticks

                result.Parameters = result.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    Dim success = cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    If Not success Then Throw New Exception(cn.ConnectionError)

                    cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                    ' only the first 500 rows are kept. Later reuse of this entry is then limited
                    ' to exact matches.
                    If result.MaxRows IsNot Nothing AndAlso dt.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If

                    result.MasterData = dt
                    ' The item is cached before Finalise runs, and only loads that reach this
                    ' point are stored.
                    CacheItemList.Add(result)
                    result.Finalise(errLocation, timer_id, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors and other errors are passed to Finalise in different arguments.
                    result.Finalise(errLocation, timer_id, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(errLocation, timer_id, Nothing, ex, Nothing, False)
                Finally
                    ' This runs on success or failure, so the connection and adapter are released
                    ' either way.
                    cn?.CloseConn()
                    cn.Dispose()
                    da.Dispose()
                End Try

                ' A failed load is returned as is, without row filtering.
                If Not result.Success Then Return result

            End If

            ' This fires for both freshly loaded and cached truncated entries, before the
            ' requested IDs are applied.
            If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

            'return result
            Return result.ApplyLinq(JobTitleGroupID, ParentUserGroupID, TeamMemberUID, TeamRoleID, LocationID, CompletedByUID)

        Finally
            ' This runs on every exit, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
