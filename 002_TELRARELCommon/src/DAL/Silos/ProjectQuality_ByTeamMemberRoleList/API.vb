' Serves team-member-role quality data through an in-memory cache placed in front of a stored
' procedure. Get first drops expired entries from CacheItemList, then looks for a cached item
' whose filters can answer the request. Only when none is found does it open a connection, run the
' procedure, cap the rows and add the new item to the list. Each successful path ends in
' ApplyLinq, which returns a filtered copy rather than the cached table. CacheExists looks items
' up in the same list by CacheItemID.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports System.ComponentModel
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectQuality_ByTeamMemberRoleList

    Public Class API
        ''' <summary>
        ''' Shared by all calls on this API instance. Items are added only after a successful fill
        ''' and are removed only when found expired at the start of Get.
        ''' </summary>
        Friend Property CacheItemList() As New BlockingCollection(Of CacheItem)
        Friend Property CacheName() As String = "ProjectQuality_ByTeamMemberRoleList"

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Every argument is optional, and Nothing means the filter is not set. The same values
        ''' both select a cached item and become the procedure's parameters when a query is needed.
        ''' </summary>
        Public Function [Get](Optional ByVal JobTitleGroupID As Integer? = Nothing, Optional ByVal ParentUserGroupID As Integer? = Nothing, Optional ByVal TeamMemberUID As Integer? = Nothing, Optional ByVal TeamRoleID As Integer? = Nothing, Optional ByVal LocationID As Integer? = Nothing, Optional ByVal DateFrom As Date? = Nothing, Optional ByVal DateTo As Date? = Nothing) As CacheItem

            Dim current_item As New CacheItem(JobTitleGroupID, ParentUserGroupID, TeamMemberUID, TeamRoleID, LocationID, DateFrom, DateTo)
            current_item.ProcName = "usp_GetProjectQuality_ByTeamMemberRoleList"
            current_item.RootName = "ProjectQuality_ByTeamMemberRoleList"
            current_item.RootDisplayName = "ProjectQuality_ByTeamMemberRoleList"
            Dim GetParentMethodName As String = Nothing

            '++RENNONOR
            RENNONOR.LastActivityDateTime = DateTime.Now
            ' The Finally below hides the hourglass on every exit, including early returns and
            ' exceptions, while it is shown only on the database path.
            Try
                '--RENNONOR

                For n = 1 To CacheItemList.Count
                    ' Each pass takes one item and re-adds it only if it has not expired. Re-added
                    ' items go to the back of the default queue, so after Count passes every item
                    ' has been checked once and the expired ones are gone.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Items that expire latest are tried first, so among several matches the one that
                ' expires last wins.
                For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

                    ' A truncated item holds only the first MaxRows rows, so it is reused only
                    ' when all seven filters match exactly; a narrower request could need rows
                    ' beyond the cut.
                    If item.IsMaxRows Then
                        If Not item.JobTitleGroupID.ExactMatch(JobTitleGroupID) OrElse
                       Not item.ParentUserGroupID.ExactMatch(ParentUserGroupID) OrElse
                       Not item.TeamMemberUID.ExactMatch(TeamMemberUID) OrElse
                       Not item.TeamRoleID.ExactMatch(TeamRoleID) OrElse
                       Not item.LocationID.ExactMatch(LocationID) OrElse
                       Not item.DateFrom.ExactMatch(DateFrom) OrElse
                       Not item.DateTo.ExactMatch(DateTo) Then
                            Continue For
                        Else
                            current_item = item
                            Exit For
                        End If
                    End If

                    ' For a complete item, the two group filters must match. A cached item with no
                    ' TeamMemberUID serves any requested team member, because ApplyLinq narrows
                    ' the rows afterwards, while role, location and dates must still match.
                    ' Example: an entry built with TeamMemberUID Nothing answers a later request
                    ' for team member 42.
                    If Not item.JobTitleGroupID.ExactMatch(JobTitleGroupID) OrElse Not item.ParentUserGroupID.ExactMatch(ParentUserGroupID) Then Continue For
                    If item.TeamMemberUID Is Nothing OrElse item.TeamMemberUID.ExactMatch(TeamMemberUID) Then
                        If item.TeamRoleID.ExactMatch(TeamRoleID) AndAlso
                       item.LocationID.ExactMatch(LocationID) AndAlso
                       item.DateFrom.ExactMatch(DateFrom) AndAlso
                       item.DateTo.ExactMatch(DateTo) Then
                            current_item = item
                            Exit For
                        End If
                    End If

                Next

                ' MasterData is still Nothing only when no cached item was selected, since cached
                ' items get their table before they are added.
                If current_item.MasterData Is Nothing Then
                    current_item.CacheItemID = DateTime.Now.Ticks
                    current_item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectQuality_ByTeamMemberRoleList)
                    current_item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectQuality_ByTeamMemberRoleList)
                    ' Query timeout, expiry and row cap are read per procedure from
                    ' RENNONOR.DataLayer on each cache miss.
                    current_item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectQuality_ByTeamMemberRoleList)

                    Dim Conn As New Framework.Connection, Cmd As SqlCommand, da As New SqlDataAdapter, dt As New DataTable
                    Dim CacheItemID As Long = DateTime.Now.Ticks
                    current_item.Parameters = current_item.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception so it reaches Finalise through
                        ' the same path as query errors.
                        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(Conn.ConnectionError)
                        End If
                        Cmd = New SqlCommand With {
                        .Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = current_item.QueryTimeout,
                        .CommandText = current_item.ProcName
                    }

                        ' SQLParameters creates fresh SqlParameter objects on this read, so they
                        ' are not shared with the list stored in Parameters; a SqlParameter can
                        ' belong to only one parameter collection.
                        Cmd.Parameters.AddRange(current_item.SQLParameters.ToArray)
                        da.SelectCommand = Cmd
                        ' BeginLoadData suspends notifications, index maintenance and constraint
                        ' checks while Fill loads the rows.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim RowCount As Integer = dt.Rows.Count
                        ' Example: with MaxRows 5000 and 5200 rows returned, the table is cut to
                        ' the first 5000 and the item is marked IsMaxRows. If MaxRows is Nothing,
                        ' the comparison yields Nothing and no cut happens.
                        If RowCount > current_item.MaxRows Then
                            current_item.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(current_item.MaxRows.Value).CopyToDataTable
                        End If

                        current_item.MasterData = dt
                        ' The item enters the cache only after the table is filled and capped, so
                        ' a failed query leaves no entry.
                        CacheItemList.Add(current_item)
                        current_item.Finalise(GetParentMethodName, CacheItemID, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SqlException and other exceptions go to Finalise in different argument
                        ' positions, and the connection and adapter are released in Finally either
                        ' way.
                        current_item.Finalise(GetParentMethodName, CacheItemID, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        current_item.Finalise(GetParentMethodName, CacheItemID, Nothing, ex, Nothing, False)
                    Finally
                        Conn.CloseConn()
                        Conn.Dispose()
                        da.Dispose()
                    End Try
                    ' A failed item is returned as it is, without filtering.
                    If Not current_item.Success Then Return current_item
                End If
                If current_item.IsMaxRows Then
                    ' Also raised on cache hits whenever the selected item was truncated.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(current_item)
                End If
                ' Narrows the rows to the requested team member and returns a new item, so callers
                ' never hold the cached table itself.
                Return current_item.ApplyLinq(TeamMemberUID)
                '++RENNONOR
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
            '--RENNONOR

        End Function

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID; zero matches and duplicate
                ' IDs both give False.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

        ReadOnly _appDbCredentials As AppDBCredentials

    End Class

End Namespace
