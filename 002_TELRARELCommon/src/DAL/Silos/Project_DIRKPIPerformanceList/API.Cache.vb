' Serves the Project_DIRKPIPerformanceList report from an in-memory cache and calls the stored
' procedure only when no stored entry can answer the request. Get first drops expired entries. It
' then scans the rest, latest expiry first, for an entry that matches exactly or is broad enough
' to narrow. On a miss it fills a new CacheItem from the database and adds it to the shared list.
' Each successful result passes through CacheItem.ApplyLinq, which returns a separate filtered
' item.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Project_DIRKPIPerformanceList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared store of loaded entries for this instance; the blocking collection allows concurrent
    ''' TryTake and Add, which the expiry sweep in Get relies on.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Project_DIRKPIPerformanceList"

    ''' <summary>
    ''' Default property, so api(id) is True only when exactly one stored entry carries that
    ''' CacheItemID; zero or duplicate IDs give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
               Optional DateFrom As Date? = Nothing,
       Optional DateTo As Date? = Nothing,
       Optional OfficeID As Integer? = Nothing,
       Optional WorkflowTypeID As Integer? = Nothing,
       Optional HasNoParentProject As Boolean = False,
       Optional TeamRoleID As Integer? = Nothing,
       Optional RoleKPIReportStatusID As Integer? = Nothing) As CacheItem

        ' Starts as the request's key with no MasterData; a cache hit replaces it with the stored
        ' entry, so MasterData still being Nothing later signals a miss.
        Dim cacheItemIn As New CacheItem(DateFrom, DateTo, OfficeID, WorkflowTypeID, HasNoParentProject, TeamRoleID, RoleKPIReportStatusID)
        With cacheItemIn
            .ProcName = "usp_GetProject_DIRKPIPerformanceList"
            .RootName = "Project_DIRKPIPerformanceList"
            .RootDisplayName = "Project_DIRKPIPerformanceList"
        End With
        Dim errMsg As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now()

        Try

            ' Check if any of the cache items have expired. If so, remove it from the cache.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' The loop bound is read once, so with the default queue ordering each entry is
                ' taken once and re-added only if its expiry is still in the future; expired
                ' entries are simply not put back.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now() Then CacheItemList.Add(taken)
            Next

            ' Check if the data already exists in the cache and use it (most recent carried across).
            For Each cacheItemTmp In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                ' A truncated entry lacks the rows beyond MaxRows, so it can only answer the
                ' identical request; filtering it further could miss matching rows.
                If cacheItemTmp.IsMaxRows Then

                    ' Only use cacheItemTmp if the cacheItemIn is the same
                    If ExactMatch(cacheItemTmp.DateFrom, DateFrom) AndAlso
                                  ExactMatch(cacheItemTmp.DateTo, DateTo) AndAlso
                                  ExactMatch(cacheItemTmp.OfficeID, OfficeID) AndAlso
                                  ExactMatch(cacheItemTmp.WorkflowTypeID, WorkflowTypeID) AndAlso
                                  ExactMatch(cacheItemTmp.HasNoParentProject, HasNoParentProject) AndAlso
                                  ExactMatch(cacheItemTmp.TeamRoleID, TeamRoleID) AndAlso
                                  ExactMatch(cacheItemTmp.RoleKPIReportStatusID, RoleKPIReportStatusID) Then
                        cacheItemIn = cacheItemTmp
                        Exit For
                    Else
                        Continue For
                    End If

                Else
                    ' A complete entry can serve a narrower request. Dates must match exactly,
                    ' while a Nothing filter or a False flag on the entry means it holds every
                    ' value of that column, and ApplyLinq narrows it later. Example: an entry with
                    ' OfficeID Nothing matches a request for OfficeID 5.
                    If ExactMatch(cacheItemTmp.DateFrom, DateFrom) AndAlso
                                  ExactMatch(cacheItemTmp.DateTo, DateTo) AndAlso
                       (cacheItemTmp.OfficeID Is Nothing OrElse ExactMatch(cacheItemTmp.OfficeID, OfficeID)) AndAlso
                       (cacheItemTmp.WorkflowTypeID Is Nothing OrElse ExactMatch(cacheItemTmp.WorkflowTypeID, WorkflowTypeID)) AndAlso
                       (Not cacheItemTmp.HasNoParentProject OrElse cacheItemTmp.HasNoParentProject = HasNoParentProject) AndAlso
                       (cacheItemTmp.TeamRoleID Is Nothing OrElse ExactMatch(cacheItemTmp.TeamRoleID, TeamRoleID)) AndAlso
                       (cacheItemTmp.RoleKPIReportStatusID Is Nothing OrElse ExactMatch(cacheItemTmp.RoleKPIReportStatusID, RoleKPIReportStatusID)) Then
                        cacheItemIn = cacheItemTmp
                        Exit For
                    Else
                        Continue For
                    End If
                End If
            Next

            ' The cache entry does not exist and therefore we need to create it and return it.
            If cacheItemIn.MasterData Is Nothing Then

                cacheItemIn.CacheItemID = Date.Now().Ticks
                cacheItemIn.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_DIRKPIPerformanceList)
                cacheItemIn.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_DIRKPIPerformanceList)
                cacheItemIn.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_DIRKPIPerformanceList)

                Dim conn As Connection = New Connection
                Dim cmd As SqlCommand
                Dim sda As New SqlDataAdapter
                Dim dt As New DataTable
                Dim logId As Long = Date.Now().Ticks

                cacheItemIn.Parameters = cacheItemIn.SQLParameters()

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception carrying the connection error, so the
                    ' general Catch below records it through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItemIn.QueryTimeout, .CommandText = cacheItemIn.ProcName}
                    ' SQLParameters builds new SqlParameter objects on each access, so the command
                    ' gets its own set rather than the list stored in Parameters.
                    cmd.Parameters.AddRange(cacheItemIn.SQLParameters.ToArray)
                    sda.SelectCommand = cmd

                    dt.BeginLoadData()
                    sda.Fill(dt)
                    dt.EndLoadData()

                    ' Check if the MaxRows setting is exceeded and if so, strip down the number of rows.
                    Dim TotalRowCount As Integer = dt.Rows.Count
                    ' Example: with MaxRows 1000 and 1500 rows returned, the first 1000 are kept
                    ' and IsMaxRows is set, which limits the entry to exact-match reuse.
                    If TotalRowCount > cacheItemIn.MaxRows Then
                        cacheItemIn.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheItemIn.MaxRows).CopyToDataTable
                    End If

                    cacheItemIn.MasterData = dt
                    CacheItemList.Add(cacheItemIn)
                    cacheItemIn.Finalise(errMsg, logId, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    cacheItemIn.Finalise(errMsg, logId, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    cacheItemIn.Finalise(errMsg, logId, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    sda.Dispose()
                End Try

                ' When Success is False the item is returned as is, skipping the max-rows handler
                ' and filtering.
                If cacheItemIn.Success = False Then Return cacheItemIn
            End If

            ' Raised on each call that uses a truncated entry, whether freshly loaded or reused.
            If cacheItemIn.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemIn)

            ' Filtering uses the request's values, not the entry's, and returns a new item, so the
            ' cached table stays as loaded.
            Return cacheItemIn.ApplyLinq(OfficeID, WorkflowTypeID, HasNoParentProject, TeamRoleID, RoleKPIReportStatusID)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
