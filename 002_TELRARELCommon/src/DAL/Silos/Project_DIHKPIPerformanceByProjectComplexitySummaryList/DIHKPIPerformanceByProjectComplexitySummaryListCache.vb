' Returns the Project_DIHKPIPerformanceByProjectComplexitySummaryList rows from an in-memory cache
' keyed on eight filter values, and calls the stored procedure only on a miss. API.Get prunes
' expired entries from the shared CacheItemList and then looks for the newest entry that fits.
' Truncated entries must match all eight filters exactly. Complete entries loaded with no
' ProjectComplexityID or InHouseKPIReportStatusID fit any requested value for those filters. On a
' miss it reads settings from RENNONOR.DataLayer, fills and caps a DataTable and caches the new
' entry. Every successful result passes through ApplyLinq with the two loosely matched filters.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList

Public Class CacheExpiry
End Class

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' This list is shared by all calls on one API instance, and Get prunes it and adds to it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Project_DIHKPIPerformanceByProjectComplexitySummaryList"
    ''' <summary>
    ''' True only when exactly one entry has the ID. IDs are Date.Now.Ticks values set at load time.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From row In CacheItemList Where row.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    Public Function [Get](Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional OfficeID As Integer? = Nothing, Optional ProjectComplexityID As Integer? = Nothing, Optional WorkflowTypeID As Integer? = Nothing, Optional HasNoParentProject As Boolean = False, Optional InHouseKPIReportStatusID As Integer? = Nothing, Optional OfficeID_ServiceLineID As Integer? = Nothing) As CacheItem

        ' All eight filters, HasNoParentProject included, go into the new entry, and its
        ' SQLParameters feed the procedure on a miss.
        Dim ret As CacheItem = New CacheItem(DateFrom, DateTo, OfficeID, ProjectComplexityID, WorkflowTypeID, HasNoParentProject, InHouseKPIReportStatusID, OfficeID_ServiceLineID)
        ret.ProcName = "usp_GetProject_DIHKPIPerformanceByProjectComplexitySummaryList"
        ret.RootName = "Project_DIHKPIPerformanceByProjectComplexitySummaryList"
        ret.RootDisplayName = "Project_DIHKPIPerformanceByProjectComplexitySummaryList"
        Dim errMessage As String = Nothing
        ' Set on every call, whether or not the cache is hit.
        RENNONOR.LastActivityDateTime = Now
        Try
            ' Takes each entry out once and re-adds only unexpired ones, so with 4 entries of
            ' which 2 are expired, 2 remain.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
            Next
            ' The latest-expiring entry is tried first, so the newest fitting entry wins.
            For Each item In (From row In CacheItemList Order By row.ExpiryDateTime Descending)
                If item.IsMaxRows Then
                    ' A truncated entry holds only part of its rows, so every filter must match
                    ' through ExactMatch. HasNoParentProject is wrapped as Boolean? for this
                    ' comparison.
                    If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso GeneralHelpers.ExactMatch(item.OfficeID, OfficeID) AndAlso GeneralHelpers.ExactMatch(item.ProjectComplexityID, ProjectComplexityID) AndAlso GeneralHelpers.ExactMatch(item.WorkflowTypeID, WorkflowTypeID) AndAlso GeneralHelpers.ExactMatch(item.HasNoParentProject, New Boolean?(HasNoParentProject)) AndAlso GeneralHelpers.ExactMatch(item.InHouseKPIReportStatusID, InHouseKPIReportStatusID) AndAlso GeneralHelpers.ExactMatch(item.OfficeID_ServiceLineID, OfficeID_ServiceLineID) Then
                        ret = item
                        Exit For
                    End If
                Else
                    ' A complete entry whose ProjectComplexityID or InHouseKPIReportStatusID is
                    ' Nothing fits any requested value for that filter. For example, an entry
                    ' loaded with ProjectComplexityID Nothing serves a request for 3 if the other
                    ' filters match. HasNoParentProject is compared directly here.
                    If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso GeneralHelpers.ExactMatch(item.OfficeID, OfficeID) AndAlso (item.ProjectComplexityID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ProjectComplexityID, ProjectComplexityID)) AndAlso GeneralHelpers.ExactMatch(item.WorkflowTypeID, WorkflowTypeID) AndAlso item.HasNoParentProject = HasNoParentProject AndAlso (item.InHouseKPIReportStatusID Is Nothing OrElse GeneralHelpers.ExactMatch(item.InHouseKPIReportStatusID, InHouseKPIReportStatusID)) AndAlso GeneralHelpers.ExactMatch(item.OfficeID_ServiceLineID, OfficeID_ServiceLineID) Then
                        ret = item
                        Exit For
                    End If
                End If
            Next
            ' MasterData that is still empty means nothing fitted. Cached entries always have
            ' MasterData, because they are added only after it is set.
            If ret.MasterData Is Nothing Then
                ret.CacheItemID = Date.Now.Ticks
                ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_DIHKPIPerformanceByProjectComplexitySummaryList)
                ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_DIHKPIPerformanceByProjectComplexitySummaryList)
                ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_DIHKPIPerformanceByProjectComplexitySummaryList)
                Dim conn As New Connection
                Dim sqlCmd As SqlCommand
                Dim sqlAdp As New SqlDataAdapter
                Dim dta As New DataTable
                Dim entryTime As Long
                entryTime = Date.Now.Ticks
                ret.Parameters = ret.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A False return from OpenConn is thrown as an exception so that it reaches
                    ' Finalise like query errors.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    Else
                        sqlCmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ret.QueryTimeout,
                            .CommandText = ret.ProcName
                        }
                        sqlCmd.Parameters.AddRange(ret.SQLParameters.ToArray)
                        sqlAdp.SelectCommand = sqlCmd
                        dta.BeginLoadData()
                        sqlAdp.Fill(dta)
                        dta.EndLoadData()
                        Dim tmpCount As Integer = dta.Rows.Count
                        Dim tmpMaxRows = ret.MaxRows
                        ' With MaxRows 200, a 250-row result keeps its first 200 rows and is
                        ' flagged. A 200-row result stays unflagged.
                        If tmpMaxRows.HasValue AndAlso tmpCount > tmpMaxRows.GetValueOrDefault Then
                            ret.IsMaxRows = True
                            dta = (From row In dta.AsEnumerable Take ret.MaxRows.Value).CopyToDataTable
                        End If
                        ret.MasterData = dta
                        ' Cached before Finalise runs. An exception thrown earlier leaves nothing
                        ' cached.
                        CacheItemList.Add(ret)
                        ret.Finalise(errMessage, entryTime, Nothing, Nothing, Nothing, False)
                    End If
                Catch sqlExc As SqlException
                    ret.Finalise(errMessage, entryTime, Nothing, Nothing, sqlExc, False)
                Catch exc As Exception
                    ret.Finalise(errMessage, entryTime, Nothing, exc, Nothing, False)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    sqlAdp.Dispose()
                End Try
                ' A failed load returns the entry as it is, without ApplyLinq or the max-rows
                ' handler.
                If Not ret.Success Then
                    Return ret
                End If
            End If
            ' Also fires on cache hits, because a truncated entry keeps IsMaxRows.
            If ret.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(ret)
            End If
            ' Cached and fresh results both pass through ApplyLinq with the two filters that the
            ' lookup at the complete-entry branch may match loosely.
            Return ret.ApplyLinq(ProjectComplexityID, InHouseKPIReportStatusID)
        Finally
            ' Runs on every exit, including cache hits, where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
