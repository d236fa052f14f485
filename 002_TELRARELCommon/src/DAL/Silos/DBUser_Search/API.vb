Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.DBUser_Search
''' <summary>
''' Per-instance in-memory cache of usp_GetDBUser_Search results. Each Get either reuses a cached
''' table or runs the procedure, then filters the rows for the caller.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String
    ''' <summary>
    ''' True only when exactly one cached item has this id, so a duplicated id reads as absent.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        MyBase.New()
        Me.CacheItemList = New BlockingCollection(Of CacheItem)
        Me.CacheName = "DBUser_Search"
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' IsActive False applies no active filter, so both active and inactive users come back.
    ''' </summary>
    Public Function [Get](Optional ByVal DBUserID As Integer? = Nothing, Optional ByVal ProjectID As Integer? = Nothing, Optional ByVal TeamRoleID As Integer? = Nothing, Optional ByVal DBSearchText As String = Nothing, Optional ByVal IsActive As Boolean = False) As CacheItem
        Dim item As New CacheItem(DBUserID, ProjectID, TeamRoleID, DBSearchText, IsActive)
        item.ProcName = "usp_GetDBUser_Search"
        item.RootName = "DBUser_Search"
        item.RootDisplayName = "DBUser_Search"
        Dim methodName As String = Nothing

        TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' remove aged items from cache list
            For n = 1 To Me.CacheItemList.Count
                ' Items whose expiry is now or earlier are dropped before matching, so they are
                ' not reused below.
                Dim taken As CacheItem = Nothing
                If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
            Next

            ' refresh cache contents
            For Each dalCacheItem In Me.CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
                ' Candidates are scanned latest expiry first, so the newest matching entry wins. A
                ' truncated result holds only the first MaxRows rows and could silently miss rows
                ' for any other criteria, so all five values must match exactly.
                If dalCacheItem.IsMaxRows = True Then
                    'Note: If a max rows flag dalCacheItem is found, then the search criteria must be an exact match
                    If Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(dalCacheItem.DBUserID, DBUserID) OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(dalCacheItem.ProjectID, ProjectID) OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(dalCacheItem.TeamRoleID, TeamRoleID) OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(dalCacheItem.DBSearchText, DBSearchText) OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(dalCacheItem.IsActive, IsActive) Then
                        Continue For
                    End If
                    'If a max rows flag dalCacheItem is found, then there is no point in looking for a non-max rows dalCacheItem 
                    'Note: Adding additional filters to the end of this If clause will return a broader set of data for the minor filters (because they are excluded).
                    'Note: For this reason, wherever possible, use broader filters so unhelpful max rows warning messages will be avoided and we get more coverage.
                    item = dalCacheItem
                    Exit For
                ElseIf Not dalCacheItem.DBUserID.HasValue OrElse TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(dalCacheItem.DBUserID, DBUserID) Then
                    'If is not max rows dalCacheItem, add the current dalCacheItem filter parameters to the end of this If clause after checking the original filter item
                    If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(dalCacheItem.ProjectID, ProjectID) AndAlso TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(dalCacheItem.TeamRoleID, TeamRoleID) AndAlso dalCacheItem.DBSearchText = DBSearchText AndAlso (Not dalCacheItem.IsActive OrElse dalCacheItem.IsActive = IsActive) Then
                        'If a valid match is found, copy the existing cache data to our new empty class data
                        'This will cause the existing cache dalCacheItem to be secondarily filtered by our current item class (using the linq IEnumerable Where function)
                        item = dalCacheItem
                        ' A full cached result serves the request when ProjectID, TeamRoleID and
                        ' DBSearchText match, its DBUserID is unset or equal, and its IsActive is
                        ' False or equal. For example, an entry cached with no DBUserID and
                        ' IsActive False serves a request for DBUserID 7 with IsActive True,
                        ' because ApplyLinq then narrows by those two.
                        Exit For
                        'ELSE, IF ANY AVAILABLE CACHED ITEMS DO NOT MATCH THE REQUIRED CRITERIA, 
                        'Exit this If clause and proceed to execute the current stored procedure to fetch and cache a new dataset
                    End If
                End If
            Next

            'If no valid cached data is found, execute the stored procedure and look for a valid key
            If item.MasterData Is Nothing Then
                ' The id is tick-based, so two fetches in the same tick share an id, which
                ' CacheExists then reports as absent.
                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(ROOTENUM.DBUSER_SEARCH)
                item.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(ROOTENUM.DBUSER_SEARCH)
                item.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(ROOTENUM.DBUSER_SEARCH)

                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim sdp As New SqlDataAdapter()
                Dim tblResults As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                item.Parameters = item.SQLParameters

                Try
                    TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke() 'Show a busy hourglass

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                        Throw New Exception(conn.ConnectionError)
                    Else
                        cmd = New SqlCommand()
                        With cmd
                            .Connection = conn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = item.QueryTimeout
                            .CommandText = item.ProcName
                            .Parameters.AddRange(item.SQLParameters.ToArray)
                        End With

                        sdp.SelectCommand = cmd
                        tblResults.BeginLoadData()
                        sdp.Fill(tblResults)
                        tblResults.EndLoadData()

                        ' For example, MaxRows 500 and 742 returned rows keep the first 500 in
                        ' procedure order and set IsMaxRows, which later forces exact-match reuse.
                        If tblResults.Rows.Count > item.MaxRows Then
                            item.IsMaxRows = True
                            tblResults = tblResults.AsEnumerable.Take(item.MaxRows).CopyToDataTable
                        End If

                        item.MasterData = tblResults
                        ' Only a filled table is cached. A failed open or fill throws before this
                        ' line, so no entry without data is stored.
                        Me.CacheItemList.Add(item)

                        item.Finalise(methodName, startTicks, Nothing, Nothing, Nothing, False)
                    End If
                Catch ex As SqlException
                    ' SQL errors and other exceptions go to separate Finalise arguments, and
                    ' neither is rethrown here.
                    item.Finalise(methodName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As System.Exception
                    item.Finalise(methodName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    sdp.Dispose()
                End Try

                ' On failure the item is returned unfiltered, without ApplyLinq or the max-rows
                ' handler.
                If item.Success = False Then Return item
            End If

            ' This also runs on cache hits, because IsMaxRows is carried by the cached item.
            If item.IsMaxRows Then TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)

            'Apply the client filter values to the cached data set before returning the cache item
            'Note: If further filter criteria is requested, NEVER make the assumption that server parameters could be a superset of the client parameters requested.
            'Note: So always return item.ApplyLinq regardless of whether or not a server cache record is found.
            'Note: For maximum performance, ALWAYS do initial searches and linq with a max of TWO search parameters.
            'Note: If more, consider passing the first two search parameters to the server to maximise caching and client-side linq for way better performance.
            Return item.ApplyLinq(DBUserID, IsActive)

        Finally
            ' This runs on every exit, including cache hits where the hourglass was never shown.
            TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
