' Serves rows from the usp_GetProjectEfficiency_ByTeamMemberList stored procedure through an
' in-memory cache of CacheItem objects held by each API instance. Get first removes expired items.
' It then looks for a cached result that equals or covers the requested filters. On a miss it runs
' the procedure, trims the table to the configured row limit and stores the new item. Either way,
' the chosen item goes through CacheItem.ApplyLinq, which narrows the rows by the team member
' filters and returns a separate item, so the cached table itself is not filtered. The wait-cursor
' and max-rows callbacks on RENNONOR are invoked around this work.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.ProjectEfficiency_ByTeamMemberList
''' <summary>
''' ProjectEfficiency_ByTeamMemberList: API for GetProjectEfficiency_ByTeamMemberList Stored Procedure.
''' </summary>
''' <remarks>
''' Summary:- GET ALL .
''' Comments:- Results rendered to cache retrieved as a DataTable.
''' 			   Filters handled as Linq arguments.
''' </remarks>

Public Class API

    ''' <summary>
    ''' Server, database and login passed to Connection.OpenConn on each cache miss; set once by the
    ''' constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Holds the cached results for this instance; Get removes expired items from it and adds each
    ''' newly fetched item.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProjectEfficiency_ByTeamMemberList"

    ''' <summary>
    ''' True only when exactly one cached item carries the given ID. IDs come from
    ''' DateTime.Now.Ticks when an item is fetched, so the default indexer, as in api(id), checks
    ''' whether that fetch is still held.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' ProjectEfficiency_ByTeamMemberList: Get for GetProjectEfficiency_ByTeamMemberList Stored Procedure.
    ''' </summary>
    ''' <remarks>
    ''' Summary	:- Get for <see cref = "GetProjectEfficiency_ByTeamMemberList" /> Stored Procedure.
    ''' Comments:-
    ''' </remarks>

    Public Function [Get](Optional ByVal IsNotComplete As Boolean = False, Optional ByVal JobTitleGroupID? As Integer = Nothing, Optional ByVal LocationID? As Integer = Nothing, Optional ByVal OfficeID? As Integer = Nothing, Optional ByVal OfficeID_ServiceLineID? As Integer = Nothing, Optional ByVal ParentUserGroupID? As Integer = Nothing, Optional ByVal TeamMemberUID? As Integer = Nothing, Optional ByVal DateFrom? As Date = Nothing, Optional ByVal DateTo? As Date = Nothing, Optional ByVal IsComplete As Boolean = False, Optional ByVal IsTeamMemberActive As Boolean = False) As CacheItem

        ' Starts as an empty candidate carrying the request filters and procedure name. If no
        ' cached item is chosen below, its MasterData stays Nothing and the fetch path runs.
        Dim selectedItem As New CacheItem(IsNotComplete:=IsNotComplete, JobTitleGroupID:=JobTitleGroupID, LocationID:=LocationID, OfficeID:=OfficeID, OfficeID_ServiceLineID:=OfficeID_ServiceLineID, ParentUserGroupID:=ParentUserGroupID, TeamMemberUID:=TeamMemberUID, DateFrom:=DateFrom, DateTo:=DateTo, IsComplete:=IsComplete, IsTeamMemberActive:=IsTeamMemberActive) With {.ProcName = "usp_GetProjectEfficiency_ByTeamMemberList", .RootName = "ProjectEfficiency_ByTeamMemberList", .RootDisplayName = "ProjectEfficiency_ByTeamMemberList"}

        Dim errorText As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' Sweeps expired items: each of the Count items present at the start is taken once and
            ' added back only if its ExpiryDateTime is still in the future, so expired items drop
            ' out of the collection.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next


            ' Latest expiry first, so when several cached items fit the request, the one expiring
            ' last is chosen.
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A truncated result does not hold every row for its filters, so it is reused only
                ' when all eleven filters match exactly; the looser rules below are never tried
                ' for it.
                If cachedItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(cachedItem.IsNotComplete, IsNotComplete) _
                    OrElse Not GeneralHelpers.ExactMatch(cachedItem.JobTitleGroupID, JobTitleGroupID) _
                    OrElse Not GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) _
                    OrElse Not GeneralHelpers.ExactMatch(cachedItem.OfficeID, OfficeID) _
                    OrElse Not GeneralHelpers.ExactMatch(cachedItem.OfficeID_ServiceLineID, OfficeID_ServiceLineID) _
                    OrElse Not GeneralHelpers.ExactMatch(cachedItem.ParentUserGroupID, ParentUserGroupID) _
                    OrElse Not GeneralHelpers.ExactMatch(cachedItem.TeamMemberUID, TeamMemberUID) _
                    OrElse Not GeneralHelpers.ExactMatch(cachedItem.DateFrom, DateFrom) _
                    OrElse Not GeneralHelpers.ExactMatch(cachedItem.DateTo, DateTo) _
                    OrElse Not GeneralHelpers.ExactMatch(cachedItem.IsComplete, IsComplete) _
                    OrElse Not GeneralHelpers.ExactMatch(cachedItem.IsTeamMemberActive, IsTeamMemberActive) Then
                        Continue For
                    End If

                    selectedItem = cachedItem
                    Exit For
                End If

                ' Non-truncated items may cover broader requests. A cached Nothing for
                ' JobTitleGroupID, ParentUserGroupID or TeamMemberUID matches any requested value,
                ' and a cached IsTeamMemberActive of False matches either value, because ApplyLinq
                ' narrows those four later. Example: a cached JobTitleGroupID of Nothing and a
                ' request of 7 selects this item, and ApplyLinq keeps only rows with
                ' JOBTITLEGROUPID 7. The other filters must match exactly.
                If cachedItem.IsNotComplete = IsNotComplete Then
                    If cachedItem.JobTitleGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.JobTitleGroupID, JobTitleGroupID) Then
                        If (GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID)) Then
                            If (GeneralHelpers.ExactMatch(cachedItem.OfficeID, OfficeID)) Then
                                If (GeneralHelpers.ExactMatch(cachedItem.OfficeID_ServiceLineID, OfficeID_ServiceLineID)) Then
                                    If cachedItem.ParentUserGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.ParentUserGroupID, ParentUserGroupID) Then
                                        If cachedItem.TeamMemberUID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.TeamMemberUID, TeamMemberUID) Then
                                            If (GeneralHelpers.ExactMatch(cachedItem.DateFrom, DateFrom)) Then
                                                If (GeneralHelpers.ExactMatch(cachedItem.DateTo, DateTo)) Then
                                                    If (cachedItem.IsComplete = IsComplete) Then
                                                        If Not cachedItem.IsTeamMemberActive OrElse (cachedItem.IsTeamMemberActive = IsTeamMemberActive) Then
                                                            selectedItem = cachedItem
                                                            Exit For
                                                        End If
                                                    End If

                                                End If
                                            End If

                                        End If

                                    End If

                                End If

                            End If

                        End If

                    End If

                Else
                    Continue For
                End If

            Next

            ' MasterData is still Nothing only when the loop selected nothing, so this is the
            ' cache-miss path.
            If selectedItem.MasterData Is Nothing Then

                ' Ticks serve as the item's identifier, later checked by CacheExists.
                selectedItem.CacheItemID = System.DateTime.Now.Ticks
                ' Timeout, cache lifetime and row limit are each read per procedure from the data
                ' layer settings.
                selectedItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectEfficiency_ByTeamMemberList)

                selectedItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectEfficiency_ByTeamMemberList)
                selectedItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectEfficiency_ByTeamMemberList)

                Dim conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim sw As Long = DateTime.Now.Ticks

                ' Keeps the parameter values on the item; the command below gets its own list from
                ' a second read of SQLParameters.
                selectedItem.Parameters = selectedItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke ' Display any wait cursor.
                    ' A failed open becomes an exception so the Catch below records it through
                    ' Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = selectedItem.QueryTimeout, .CommandText = selectedItem.ProcName}
                    cmd.Parameters.AddRange(selectedItem.SQLParameters.ToArray)
                    da.SelectCommand = cmd

                    ' BeginLoadData suspends notifications, index maintenance and constraint
                    ' checks while Fill loads the rows.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim rc As Integer = dt.Rows.Count
                    ' Keeps at most MaxRows rows and flags the item. For example, MaxRows 500 with
                    ' 730 rows returned leaves the first 500 and sets IsMaxRows, which limits
                    ' later reuse to exact filter matches.
                    If (rc > selectedItem.MaxRows) Then
                        selectedItem.IsMaxRows = True
                        dt = dt.AsEnumerable.
                            Take(selectedItem.MaxRows).
                            CopyToDataTable
                    End If
                    selectedItem.MasterData = dt

                    ' The item is added to the cache before Finalise runs.
                    CacheItemList.Add(selectedItem)

                    selectedItem.Finalise(errorText, sw)

                Catch sqlex As SqlClient.SqlException
                    ' SQL errors and other errors reach Finalise in different argument positions.
                    ' A failure raised before the Add above leaves the item out of the cache.
                    selectedItem.Finalise(errorText, sw, , , sqlex)
                Catch ex As Exception
                    selectedItem.Finalise(errorText, sw, , ex)
                Finally
                    ' Runs whether the fetch succeeded or failed, closing the connection and
                    ' disposing it and the adapter.
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed fetch is returned without Linq filtering or the max-rows callback.
                If Not selectedItem.Success Then
                    Return selectedItem
                End If

            End If

            ' Lets the caller react when the served data was cut at the row limit, for cache hits
            ' and fresh fetches alike.
            If selectedItem.IsMaxRows _
            Then RENNONOR.HandleDALIsMaxRows?.Invoke(selectedItem)

            ' Returns a filtered copy rather than the cached item, so later calls still see the
            ' full cached table.
            Return selectedItem.ApplyLinq(JobTitleGroupID:=JobTitleGroupID, ParentUserGroupID:=ParentUserGroupID, TeamMemberUID:=TeamMemberUID, IsTeamMemberActive:=IsTeamMemberActive)

        Finally
            ' Runs on every return path, including cache hits, where no show call was made.
            RENNONOR.HideDALHourGlass?.Invoke ' Hide any wait cursor.
        End Try

    End Function

End Class
End Namespace
