' Serves the pipeline performance by team role summary rows through an in-memory cache held per
' API instance, and calls a stored procedure only on a miss. Get first drops expired entries from
' CacheItemList. It then searches the remaining entries, newest expiry first, for one whose filter
' values match; a hit returns the shared cached instance itself. On a miss it reads timeout,
' expiry and row-limit settings from RENNONOR.DataLayer, fills a DataTable, trims it to the row
' limit, adds the item to the list and calls Finalise. The credentials given to the constructor
' are used for every connection opened on a miss.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Collections.Generic


Namespace DAL.Silos.Project_PipelinePerformanceByTeamRoleSummaryList


    Public Class API

        ''' <summary>
        ''' Connection details kept for the life of the instance; each cache miss opens a new
        ''' connection with them.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDbCredentials
        ''' <summary>
        ''' Thread-safe store shared by every Get call on this instance; a default
        ''' BlockingCollection is backed by a ConcurrentQueue, so TryTake removes the oldest entry
        ''' and Add appends to the end.
        ''' </summary>
        Friend Property CacheItemList() As New BlockingCollection(Of CacheItem)
        Friend Property CacheName() As String = "Project_PipelinePerformanceByTeamRoleSummaryList"

        Public Sub New(ByVal appDbCredentials As AppDbCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True when exactly one cached entry carries this ID; IDs are taken from
        ''' DateTime.Now.Ticks when an entry is fetched.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional ByVal HasNoParentProject As Boolean = False, Optional ReportDate As Date? = Nothing) As CacheItem

            ' Starts as an empty item carrying the requested filters; a cache hit replaces it, and
            ' MasterData still being Nothing afterwards is what marks a miss.
            Dim fullCacheItemFromView As New CacheItem(HasNoParentProject, ReportDate)

            fullCacheItemFromView.ProcName = "usp_GetProject_PipelinePerformanceByTeamRoleSummaryList"

            fullCacheItemFromView.RootName = "Project_PipelinePerformanceByTeamRoleSummaryList"

            fullCacheItemFromView.RootDisplayName = "Project_PipelinePerformanceByTeamRoleSummaryList"

            Dim errorMsg As String = Nothing

            ' Recorded on every call, whether it hits the cache or not.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                '  remove expired caches
                For n = 1 To Me.CacheItemList.Count
                    ' The loop bound is read once, so each entry present at the start is taken
                    ' once; only entries whose ExpiryDateTime is still in the future are put back,
                    ' at the end of the queue.
                    Dim taken As CacheItem = Nothing
                    If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
                Next

                'check for cache existence
                For Each item In (From c In Me.CacheItemList Order By c.ExpiryDateTime Descending)

                    ' max rows 
                    If item.IsMaxRows Then

                        ' A truncated entry holds only the first MaxRows rows, so it is reused
                        ' only when both filters pass ExactMatch.
                        If Not (item.HasNoParentProject.ExactMatch(HasNoParentProject) AndAlso item.ReportDate.ExactMatch(ReportDate)) Then
                            Continue For
                        End If

                        fullCacheItemFromView = item

                        Exit For

                    Else
                        ' all data cache match
                        If item.HasNoParentProject = HasNoParentProject AndAlso item.ReportDate.ExactMatch(ReportDate) Then

                            fullCacheItemFromView = item

                            Exit For

                        End If

                    End If

                Next item

                ' Nothing here means no cached entry matched and the data must be fetched; a
                ' matched entry already carries its table.
                If fullCacheItemFromView.MasterData Is Nothing Then

                    'add cache
                    fullCacheItemFromView.CacheItemID = DateTime.Now.Ticks
                    ' Settings are looked up per stored procedure each time an entry is built, so
                    ' a changed setting takes effect at the next miss.
                    fullCacheItemFromView.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_PipelinePerformanceByTeamRoleSummaryList)
                    fullCacheItemFromView.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_PipelinePerformanceByTeamRoleSummaryList)
                    fullCacheItemFromView.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_PipelinePerformanceByTeamRoleSummaryList)

                    ' get data
                    Dim conn As New Connection
                    Dim cmd As SqlCommand

                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on each read, so the list kept
                    ' in Parameters and the set added to the command are separate instances; a
                    ' SqlParameter can belong to only one command's collection at a time.
                    fullCacheItemFromView.Parameters = fullCacheItemFromView.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' Open the connection
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' Thrown as a plain Exception so the general catch below records it
                            ' through Finalise.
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
                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill loads the rows, and EndLoadData restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        Dim RowCount As Integer = dt.Rows.Count

                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True
                        ' and only the first 500 rows are kept; if MaxRows has no value, the
                        ' comparison yields Nothing and the table is kept whole.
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

                        ' SQL Server errors are passed in their own argument position, apart from
                        ' other exceptions; on either failure the item never reaches the Add call,
                        ' so it is not cached.
                        fullCacheItemFromView.Finalise(errorMsg, startTicks, Nothing, Nothing, cSharpException)

                    Catch ex As Exception

                        fullCacheItemFromView.Finalise(errorMsg, startTicks, Nothing, ex)

                    Finally

                        ' Runs on success and failure alike, so the connection and adapter are
                        ' released before the result is checked.
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If

                        conn.Dispose()
                        da.Dispose()

                    End Try

                    ' A failed fetch returns at once and skips the max-rows handler.
                    If fullCacheItemFromView.Success = False Then

                        Return fullCacheItemFromView

                    End If

                End If

                ' Raised for cache hits as well as fresh fetches whenever the returned table was
                ' truncated.
                If fullCacheItemFromView.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(fullCacheItemFromView)
                End If
                Return fullCacheItemFromView

            Finally

                ' Runs on every exit from Get, including cache hits and early failure returns.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

End Namespace
