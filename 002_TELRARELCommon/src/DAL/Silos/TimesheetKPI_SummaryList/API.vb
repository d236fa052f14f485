' Serves TimesheetKPI_SummaryList rows from an in-memory cache that all Get calls on one API
' instance share. Get first drops expired entries. It then looks for a cached item whose dates
' match and whose filters are equal or left empty. On a miss it runs
' usp_GetTimesheetKPI_SummaryList, trims the rows to MaxRows and caches the whole result. Either
' way the stored item goes through ApplyLinq, which returns a filtered copy, so the cached table
' itself is never narrowed.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TimesheetKPI_SummaryList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TimesheetKPI_SummaryList"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so both a missing ID and a duplicated ID
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' A failed query returns its item without filtering, so the caller can inspect Success;
    ''' otherwise the result is a filtered copy built by ApplyLinq.
    ''' </summary>
    Public Function [Get](Optional ByVal DateFrom As Date? = Nothing, Optional ByVal DateTo As Date? = Nothing, Optional ByVal JobTitleGroupID As Integer? = Nothing, Optional ByVal LocationID As Integer? = Nothing, Optional ByVal ParentUserGroupID As Integer? = Nothing, Optional ByVal TeamMemberUID As Integer? = Nothing) As CacheItem

        Dim cacheItemToReturn As New CacheItem(DateFrom, DateTo, JobTitleGroupID, LocationID, ParentUserGroupID, TeamMemberUID)

        cacheItemToReturn.ProcName = "usp_GetTimesheetKPI_SummaryList"
        cacheItemToReturn.RootName = "TimesheetKPI_SummaryList"
        cacheItemToReturn.RootDisplayName = "TimesheetKPI_SummaryList"

        Dim userName As String = Nothing

        ' -------------------------------------

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' Clean up cache : remove expired items

            For n = 1 To Me.CacheItemList.Count
                ' Takes and re-adds Count times and keeps only unexpired items; with the
                ' collection's default queue order, each re-added item goes to the back, so each
                ' pass takes the next item in turn.
                Dim taken As CacheItem = Nothing
                If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
            Next

            ' Check if cacheitem exists

            For Each item In Me.CacheItemList.OrderByDescending(Function(q) q.ExpiryDateTime)

                ' Items are scanned latest-expiring first. A truncated result lacks the rows past
                ' MaxRows, so filtering it locally could miss data; it is reused only when all six
                ' arguments match exactly.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso
                        GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso
                        GeneralHelpers.ExactMatch(item.JobTitleGroupID, JobTitleGroupID) AndAlso
                        GeneralHelpers.ExactMatch(item.LocationID, LocationID) AndAlso
                        GeneralHelpers.ExactMatch(item.ParentUserGroupID, ParentUserGroupID) AndAlso
                        GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) Then
                        cacheItemToReturn = item
                        Exit For
                    Else
                        Continue For
                    End If
                End If

                ' A complete result can serve a narrower request: the dates must match, and a
                ' filter the cached item left empty accepts any requested value. Example: a cached
                ' LocationID of Nothing serves a request for LocationID 5, and ApplyLinq then
                ' keeps only the location 5 rows.
                If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso
                    GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then
                    If Not (item.JobTitleGroupID.HasValue) OrElse
                        GeneralHelpers.ExactMatch(item.JobTitleGroupID, JobTitleGroupID) Then
                        If Not (item.LocationID.HasValue) OrElse
                            GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
                            If Not (item.ParentUserGroupID.HasValue) OrElse
                                GeneralHelpers.ExactMatch(item.ParentUserGroupID, ParentUserGroupID) Then
                                If Not (item.TeamMemberUID.HasValue) OrElse
                                    GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) Then
                                    cacheItemToReturn = item
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If

            Next item

            ' Still Nothing only when no cached item matched, because items enter the cache only
            ' after MasterData is set.
            If cacheItemToReturn.MasterData Is Nothing Then

                cacheItemToReturn.CacheItemID = DateTime.Now.Ticks

                ' Set data-specific fields - ExpiryMins, MaxRows, QueryTimeout

                cacheItemToReturn.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTimesheetKPI_SummaryList)
                cacheItemToReturn.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTimesheetKPI_SummaryList)
                cacheItemToReturn.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTimesheetKPI_SummaryList)

                Dim cnn As New Connection()
                Dim sqlCmd As SqlCommand
                Dim sqlDap As New SqlDataAdapter
                Dim dtt As New DataTable
                Dim newID As Long = DateTime.Now.Ticks

                ' Add executed query parameters to cache item
                cacheItemToReturn.Parameters = cacheItemToReturn.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open throws into the generic Catch below, which hands the exception
                    ' to Finalise.
                    If cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(cnn.ConnectionError)

                    sqlCmd = New SqlCommand
                    sqlCmd.Connection = cnn.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = cacheItemToReturn.QueryTimeout
                    sqlCmd.CommandText = cacheItemToReturn.ProcName

                    ' SQLParameters builds new objects on each read, so the command gets its own
                    ' set, apart from those stored in Parameters; an SqlParameter can belong to
                    ' only one collection.
                    sqlCmd.Parameters.AddRange(cacheItemToReturn.SQLParameters.ToArray)

                    sqlDap.SelectCommand = sqlCmd

                    dtt.BeginLoadData()
                    sqlDap.Fill(dtt)
                    dtt.EndLoadData()
                    Dim dttrowCount As Integer = dtt.Rows.Count
                    ' Example: 1,500 rows with MaxRows 1,000 keeps the first 1,000 and sets
                    ' IsMaxRows, which later limits reuse of this item to exact matches.
                    If dttrowCount > cacheItemToReturn.MaxRows Then
                        cacheItemToReturn.IsMaxRows = True
                        dtt = dtt.AsEnumerable.Take(cacheItemToReturn.MaxRows).CopyToDataTable
                    End If
                    cacheItemToReturn.MasterData = dtt

                    ' Caching the unfiltered result lets later requests with other filters reuse
                    ' it; a failure before this line keeps the item out of the cache.
                    CacheItemList.Add(cacheItemToReturn)

                    cacheItemToReturn.Finalise(userName, newID, Nothing, Nothing, Nothing, False)

                Catch exSql As SqlException

                    cacheItemToReturn.Finalise(userName, newID, Nothing, Nothing, exSql, False)

                Catch ex As Exception

                    cacheItemToReturn.Finalise(userName, newID, Nothing, ex, Nothing, False)

                Finally

                    cnn?.CloseConn()
                    cnn.Dispose()
                    sqlDap.Dispose()

                End Try

                ' -------------------------------------

                If cacheItemToReturn.Success = False Then
                    ' A failed item skips both the max-rows callback and ApplyLinq.
                    Return cacheItemToReturn
                End If

            End If

            If cacheItemToReturn.IsMaxRows Then
                ' Runs for cache hits as well as fresh queries whenever the result is truncated.
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemToReturn)
            End If

            ' Only the four ID filters are applied again; the dates already match exactly.
            Return cacheItemToReturn.ApplyLinq(JobTitleGroupID, LocationID, ParentUserGroupID, TeamMemberUID)

            ' -------------------------------------

        Finally

            ' Runs on every exit, including the early return above, while ShowDALHourGlass runs
            ' only on a cache miss.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class

End Namespace
