' Serves pipeline performance rows through an in-memory cache held per API instance, and calls a
' stored procedure only on a miss. Get purges expired entries, then looks for a matching entry,
' newest expiry first; a complete entry fetched without a status ID can serve a request for any
' status ID. On a miss it loads settings from RENNONOR.DataLayer, fills and trims a DataTable,
' caches the item and calls Finalise. Each successful path ends in ApplyLinq, which returns a new
' item whose table is filtered to the requested status ID, so callers do not receive the cached
' instance on success.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Collections.Generic


Namespace DAL.Silos.Project_PipelinePerformanceList


    Public Class API

        Private ReadOnly _appDbCredentials As AppDbCredentials

        ''' <summary>
        ''' Thread-safe store shared by every Get call on this instance; a default
        ''' BlockingCollection is backed by a ConcurrentQueue, so TryTake removes the oldest entry
        ''' and Add appends.
        ''' </summary>
        Friend Property CacheItemList() As New BlockingCollection(Of CacheItem)
        Friend Property CacheName() As String = "Project_PipelinePerformanceList"

        Public Sub New(ByVal appDbCredentials As AppDbCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True when exactly one cached entry carries this ID, which is taken from
        ''' DateTime.Now.Ticks at fetch time.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional ByVal HasNoParentProject As Boolean = False, Optional ReportDate As Date? = Nothing, Optional InHouseKPIStatusID As Integer? = Nothing) As CacheItem

            ' Starts empty with the requested filters; MasterData still being Nothing after the
            ' search marks a miss.
            Dim fullCacheItemFromView As New CacheItem(HasNoParentProject, ReportDate, InHouseKPIStatusID)

            fullCacheItemFromView.ProcName = "usp_GetProject_PipelinePerformanceList"

            fullCacheItemFromView.RootName = "Project_PipelinePerformanceList"

            fullCacheItemFromView.RootDisplayName = "Project_PipelinePerformanceList"

            Dim errorMsg As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                '  remove expired caches
                For n = 1 To Me.CacheItemList.Count
                    ' The loop bound is read once, so each starting entry is taken once, and only
                    ' those not yet past ExpiryDateTime are re-added.
                    Dim taken As CacheItem = Nothing
                    If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
                Next

                'check for cache existence
                For Each item In (From c In Me.CacheItemList Order By c.ExpiryDateTime Descending)

                    ' max rows 
                    If item.IsMaxRows Then

                        ' A truncated entry is reused only when all three filters match exactly,
                        ' because rows beyond MaxRows were never loaded for it.
                        If Not (item.HasNoParentProject.ExactMatch(HasNoParentProject) AndAlso item.ReportDate.ExactMatch(ReportDate) AndAlso item.InHouseKPIStatusID.ExactMatch(InHouseKPIStatusID)) Then
                            Continue For
                        End If

                        fullCacheItemFromView = item

                        Exit For

                    Else
                        ' all data cache match
                        If item.HasNoParentProject = HasNoParentProject AndAlso item.ReportDate.ExactMatch(ReportDate) AndAlso (item.InHouseKPIStatusID.HasValue = False OrElse item.InHouseKPIStatusID.ExactMatch(InHouseKPIStatusID)) Then

                            ' Reached for a complete entry that holds no status ID or the
                            ' requested one; example: an entry fetched with no status ID also
                            ' serves a request for status 3, and ApplyLinq then keeps only the
                            ' rows with status 3.
                            fullCacheItemFromView = item

                            Exit For

                        End If

                    End If

                Next item

                ' Nothing means no entry matched, so the stored procedure must be run.
                If fullCacheItemFromView.MasterData Is Nothing Then

                    'add cache
                    fullCacheItemFromView.CacheItemID = DateTime.Now.Ticks
                    ' Per-procedure settings are read on each miss, so a changed value applies
                    ' from the next fetch.
                    fullCacheItemFromView.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_PipelinePerformanceList)
                    fullCacheItemFromView.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_PipelinePerformanceList)
                    fullCacheItemFromView.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_PipelinePerformanceList)

                    ' get data
                    Dim conn As New Connection
                    Dim cmd As SqlCommand

                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' Each read of SQLParameters creates new SqlParameter objects, so the stored
                    ' list and the command's parameters are distinct instances, as a SqlParameter
                    ' may sit in only one command's collection.
                    fullCacheItemFromView.Parameters = fullCacheItemFromView.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' Open the connection
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' Thrown as a plain Exception so the general catch records it through
                            ' Finalise.
                            Throw New Exception(conn.ConnectionError)
                        End If

                        ' Set up the command object used to run the stored proc
                        cmd = New SqlCommand
                        cmd.Connection = conn.Conn
                        cmd.CommandType = System.Data.CommandType.StoredProcedure
                        cmd.CommandTimeout = fullCacheItemFromView.QueryTimeout
                        cmd.CommandText = fullCacheItemFromView.ProcName

                        ' Add the parameters for the stored proc
                        cmd.Parameters.AddRange(fullCacheItemFromView.SQLParameters.ToArray())

                        ' Run the stored proc
                        da.SelectCommand = cmd
                        ' Suspends notifications, index upkeep and constraint checks during Fill,
                        ' then restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim RowCount As Integer = dt.Rows.Count

                        ' Example: MaxRows 500 and 620 rows returned sets IsMaxRows and keeps the
                        ' first 500 rows; a MaxRows with no value makes the comparison Nothing,
                        ' and the table stays whole.
                        If RowCount > fullCacheItemFromView.MaxRows Then
                            fullCacheItemFromView.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(fullCacheItemFromView.MaxRows.Value).CopyToDataTable
                        End If

                        ' set master table [fields defined in cache item]
                        fullCacheItemFromView.MasterData = dt

                        ' add cache item
                        Me.CacheItemList.Add(fullCacheItemFromView)

                        ' finalise the cache details
                        fullCacheItemFromView.Finalise(errorMsg, startTicks)

                    Catch cSharpException As SqlException

                        ' SQL Server errors take their own argument position; a failed fetch never
                        ' reaches Add, so it is not cached.
                        fullCacheItemFromView.Finalise(errorMsg, startTicks, Nothing, Nothing, cSharpException)

                    Catch ex As Exception

                        fullCacheItemFromView.Finalise(errorMsg, startTicks, Nothing, ex)

                    Finally

                        ' Runs on every outcome, so the connection and adapter are released before
                        ' Success is checked.
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If

                        conn.Dispose()
                        da.Dispose()

                    End Try

                    ' On failure the unfiltered, uncached item is returned directly, without
                    ' ApplyLinq or the max-rows handler.
                    If fullCacheItemFromView.Success = False Then

                        Return fullCacheItemFromView

                    End If

                End If

                ' Raised for cache hits as well as fresh fetches whenever the table was truncated.
                If fullCacheItemFromView.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(fullCacheItemFromView)
                End If
                ' Builds a new item from the cached one, with rows filtered to the requested
                ' status ID; the cached entry and its table are left unchanged.
                Return fullCacheItemFromView.ApplyLinq(InHouseKPIStatusID)

            Finally

                ' Runs on every exit from Get, including cache hits.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function


    End Class

End Namespace
