Option Strict On


Namespace DAL.Silos.ProjectComplexity
Public Class API
    ''' <summary>
    ''' Connection details passed to every OpenConn call this class makes.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Holds every loaded result until it expires; Get adds an entry only after a successful fill,
    ''' and drops an entry only when it has expired.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProjectComplexity"
    ''' <summary>
    ''' True only when exactly one cached entry carries this CacheItemID, so two entries created in
    ''' the same tick would make it return False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Either reuses a cached entry or runs the stored procedure, then returns a filtered copy made
    ''' by ApplyLinq; a Nothing ID asks for every row.
    ''' </summary>
    Public Function [Get](Optional ByVal ProjectComplexityID As Integer? = Nothing) As CacheItem

        ' This entry starts with MasterData Nothing, and only a cached match replaces it, so that
        ' check at 54 decides whether the database is queried.
        Dim CacheItem As New CacheItem(ProjectComplexityID)
        CacheItem.ProcName = "usp_GetProjectComplexity"
        CacheItem.RootName = "ProjectComplexity"
        CacheItem.RootDisplayName = "ProjectComplexity"
        Dim ApplicationLog As String = Nothing
        Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' The count is read once, so each pass takes one entry from the front and puts it back
            ' at the end only if it has not expired; every entry present at the start is visited
            ' once, and expired entries are dropped.
            For n = 1 To CacheItemList.Count
                ' CacheExpiry - remove expired item from list
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' now get non-expired item (if it exists)
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                ' A truncated entry lacks the rows past MaxRows, so it is reused only for the same
                ' ID it was loaded with.
                If item.IsMaxRows Then
                    If Common.Helpers.GeneralHelpers.ExactMatch(item.ProjectComplexityID, ProjectComplexityID) Then
                        CacheItem = item
                        Exit For
                    End If
                Else
                    ' A full load for all IDs (ID Nothing) can answer any request, because
                    ' ApplyLinq filters it afterwards; entries with the latest expiry are tried
                    ' first.
                    If item.ProjectComplexityID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ProjectComplexityID, ProjectComplexityID) Then

                        CacheItem = item
                        Exit For
                    End If
                End If
            Next


            If CacheItem.MasterData Is Nothing Then

                ' Current ticks serve as the entry's identity, which is what the CacheExists
                ' indexer looks up.
                CacheItem.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry minutes and row cap all come from per-procedure settings keyed
                ' by the same enum value.
                CacheItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectComplexity)
                CacheItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectComplexity)
                CacheItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectComplexity)
                Dim DBConnection As New Framework.Connection

                Dim SQLDataAdapter1 As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim CacheData As New DataTable

                Dim PerformanceStartTicks As Long = Date.Now.Ticks

                CacheItem.Parameters = CacheItem.SQLParameters
                Try
                    Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes a general exception, which the second Catch records
                    ' through Finalise.
                    If Not DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(DBConnection.ConnectionError)

                    Dim SQLCommand1 As New Microsoft.Data.SqlClient.SqlCommand With {
                                .Connection = DBConnection.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = CacheItem.QueryTimeout,
                                .CommandText = CacheItem.ProcName}
                    ' SQLParameters builds a new list on every read, so these parameter objects
                    ' differ from the ones stored in Parameters above.
                    SQLCommand1.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

                    SQLDataAdapter1.SelectCommand = SQLCommand1

                    CacheData.BeginLoadData()
                    SQLDataAdapter1.Fill(CacheData)
                    CacheData.EndLoadData()
                    Dim RowCount As Integer = CacheData.Rows.Count
                    ' MaxRows: cull records over MaxRows from data table
                    If RowCount > CacheItem.MaxRows Then
                        ' For example, with MaxRows 500 and 620 rows returned, only the first 500
                        ' are kept and the entry is flagged as truncated.
                        CacheItem.IsMaxRows = True
                        CacheData = (From x In CacheData Take CInt(CacheItem.MaxRows)).CopyToDataTable
                    End If


                    CacheItem.MasterData = CacheData
                    ' The entry is cached before Finalise runs, and only when the fill got this
                    ' far.
                    CacheItemList.Add(CacheItem)
                    CacheItem.Finalise(ApplicationLog, PerformanceStartTicks, Nothing, Nothing, Nothing, False)
                Catch sx As Microsoft.Data.SqlClient.SqlException
                    ' SQL errors go in the fifth argument of Finalise and other errors in the
                    ' fourth, so the two kinds are recorded separately.
                    CacheItem.Finalise(ApplicationLog, PerformanceStartTicks, Nothing, Nothing, sx, False)
                Catch ex As Exception
                    CacheItem.Finalise(ApplicationLog, PerformanceStartTicks, Nothing, ex, Nothing, False)
                Finally
                    If DBConnection IsNot Nothing Then DBConnection.CloseConn()
                    DBConnection.Dispose()

                    SQLDataAdapter1.Dispose()

                End Try
                ' A failed load is returned as it is, without ApplyLinq filtering.
                If Not CacheItem.Success Then
                    Return CacheItem
                End If
            End If

            If CacheItem.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
            ' The caller gets a new CacheItem with its own table, never the cached entry itself.
            Return CacheItem.ApplyLinq(ProjectComplexityID)

        Finally
            ' Runs for cache hits too, even though the hourglass was shown only on the database
            ' path.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
