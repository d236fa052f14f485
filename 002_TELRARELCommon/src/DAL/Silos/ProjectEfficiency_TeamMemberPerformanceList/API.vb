Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectEfficiency_TeamMemberPerformanceList
    ''' <summary>
    ''' Data access for one silo. It caches stored procedure results in memory and answers later
    ''' requests from them where it can.
    ''' </summary>
    Public Class API
#Region " Class Constructor "
        ''' <summary>
        ''' These credentials open the connection on every cache miss. Nothing else is read from
        ''' them.
        ''' </summary>
        Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region " Cache Global Params "
        ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Entries belong to this API instance. ExpireProcessRelatedCache empties the list held by
        ''' RENNONOR.DataLayer.
        ''' </summary>
        Dim _CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheItemList() As System.Collections.Concurrent.BlockingCollection(Of CacheItem)
            Get
                Return _CacheItemList
            End Get
            Set(value As System.Collections.Concurrent.BlockingCollection(Of CacheItem))
                _CacheItemList = value
            End Set
        End Property
        Dim _CacheName As String = "ProjectEfficiency_TeamMemberPerformanceList"
        Friend Property CacheName() As String
            Get
                Return _CacheName
            End Get
            Set(name As String)
                _CacheName = name
            End Set
        End Property
#End Region

#Region " Cache Fetch Method "
        ''' <summary>
        ''' True only when exactly one entry carries the id. Zero entries, or two or more sharing
        ''' the same id, give False.
        ''' </summary>
        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim memberData = Me.CacheItemList.Where(Function(item) item.CacheItemID = id)
                CacheExists = memberData.Count = 1
            End Get
        End Property
        Public Function [Get](Optional DateFrom As Date? = Nothing,
                              Optional DateTo As Date? = Nothing,
                              Optional ClientID As Integer? = Nothing,
                              Optional ProjectID As Integer? = Nothing,
                              Optional TeamMemberUID As Integer? = Nothing,
                              Optional TeamRoleID As Integer? = Nothing) As CacheItem

            ' This Get method fetches and promotes cache data, then returns a CacheItem (a filtered subset of all Cached Data with a GUID to identify it.
            ' The Consumer of the data binds to the CacheItem.MasterData property, this being a subset of the entire cached data.
            ' This method checks for existing cached data, comparing the current parameter set passed in to the Get method vs the stored cache.
            ' When data has been cached based on the current parameters it will be returned.
            ' Clever reuse of cached data is made here when the requesting parameters are a subset of the parameters originally passed in to cache data.
            ' When a newly requested data set is a sub set of the current cache then the current cache is promoted from its current cache master data set.
            ' In this way, another fetch call to the dB is avoided.
            ' Applying filter criteria from the parameters to matching data is then achieved via Linq functionality.

            ' Create this instance of this search
            Dim cache As New CacheItem(DateFrom, DateTo, ClientID, ProjectID, TeamMemberUID, TeamRoleID) With
            {
                .ProcName = "usp_GetProjectEfficiency_TeamMemberPerformanceList",
                .RootName = "ProjectEfficiency_TeamMemberPerformanceList",
                .RootDisplayName = "ProjectEfficiency_TeamMemberPerformanceList"
            }
            Dim AppErr As String = Nothing

            ' Initialise module variables
            RENNONOR.LastActivityDateTime = Date.Now

            ' There is no Catch at this level. Errors from the purge, the match loop or ApplyLinq
            ' reach the caller, and the Finally still hides the hour glass.
            Try
                ' Delete any past cacheitem data from the cache list
                For n = 1 To CacheItemList.Count
                    ' Expired entries are dropped here so the match loop below can never reuse
                    ' them.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'Get the best cache item based on current parameters
                'Order by Expiry Time descending
                For Each cacheEntry In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' Does the cache item have max rows returned from the filtered search
                    If cacheEntry.IsMaxRows Then
                        ' A truncated entry is missing the rows past MaxRows, so filtering it
                        ' could silently lose data. It is reused only when all six parameters
                        ' match exactly.
                        If Not GeneralHelpers.ExactMatch(cacheEntry.DateFrom, DateFrom) OrElse
                           Not GeneralHelpers.ExactMatch(cacheEntry.DateTo, DateTo) OrElse
                           Not GeneralHelpers.ExactMatch(cacheEntry.ClientID, ClientID) OrElse
                           Not GeneralHelpers.ExactMatch(cacheEntry.ProjectID, ProjectID) OrElse
                           Not GeneralHelpers.ExactMatch(cacheEntry.TeamMemberUID, TeamMemberUID) OrElse
                           Not GeneralHelpers.ExactMatch(cacheEntry.TeamRoleID, TeamRoleID) Then
                            Continue For
                        End If
                        cache = cacheEntry
                        Exit For
                    End If

                    ' A complete entry can serve a narrower request. Dates and TeamMemberUID must
                    ' match, but a cached Nothing for ClientID, ProjectID or TeamRoleID covers any
                    ' requested value, and ApplyLinq narrows it later. Example: cached ClientID
                    ' Nothing, requested ClientID 7, and the rows with CLIENTID 7 are returned.
                    If GeneralHelpers.ExactMatch(cacheEntry.DateFrom, DateFrom) AndAlso
                        GeneralHelpers.ExactMatch(cacheEntry.DateTo, DateTo) AndAlso
                        (Not cacheEntry.ClientID.HasValue OrElse
                                GeneralHelpers.ExactMatch(cacheEntry.ClientID, ClientID)) AndAlso
                        (Not cacheEntry.ProjectID.HasValue OrElse
                                GeneralHelpers.ExactMatch(cacheEntry.ProjectID, ProjectID)) AndAlso
                        GeneralHelpers.ExactMatch(cacheEntry.TeamMemberUID, TeamMemberUID) AndAlso
                        (Not cacheEntry.TeamRoleID.HasValue OrElse
                                GeneralHelpers.ExactMatch(cacheEntry.TeamRoleID, TeamRoleID)) Then
                        cache = cacheEntry
                        Exit For
                    End If
                Next

                ' The fresh item has no MasterData and stored entries always do, so Nothing here
                ' means no entry matched.
                If cache.MasterData Is Nothing Then

                    ' The current parameterised data set is not in any cache, so the tagged stored proc is called to get the right data
                    '
                    ' Set cache item CacheItemID to something unique
                    cache.CacheItemID = Date.Now.Ticks

                    ' Get the database specific settings for calls to the database.
                    cache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Settings.Database.ProjectEfficiencyDB)
                    ' Expiry, timeout and row cap all come from the ProjectEfficiencyDB settings.
                    cache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Settings.Database.ProjectEfficiencyDB)
                    cache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Settings.Database.ProjectEfficiencyDB)

                    ' Get the data
                    Dim dBConn As New Framework.Connection
                    Dim dBCmd As Microsoft.Data.SqlClient.SqlCommand, dBAdap As New Microsoft.Data.SqlClient.SqlDataAdapter
                    ' The query id is taken from ticks at fetch time and handed to Finalise on
                    ' every path.
                    Dim dBData As New DataTable, dBQueryID As Long = Date.Now.Ticks
                    ' Parameters keeps one set for the item. The command gets a fresh set from
                    ' SQLParameters, because a SqlParameter can belong to only one
                    ' SqlParameterCollection.
                    cache.Parameters = cache.SQLParameters
                    Try
                        'This will show the hour glass DAL call initial fetch data, or cache refresh.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        'Open the database connection
                        If Not dBConn.OpenConn(_appDbCredentials.Server,
                                               _appDbCredentials.Database,
                                               _appDbCredentials.UserName,
                                               _appDbCredentials.Password) Then Throw New Exception(dBConn.ConnectionError)
                        ' Link the command to the active connection object
                        dBCmd = New Microsoft.Data.SqlClient.SqlCommand With
                        {
                            .Connection = dBConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cache.QueryTimeout,
                            .CommandText = cache.ProcName
                        }

                        ' Add the SQL Parameters to the command coming from the cache
                        dBCmd.Parameters.AddRange(cache.SQLParameters.ToArray)
                        ' Add the command to the adapter
                        dBAdap.SelectCommand = dBCmd
                        ' Fill the data table
                        dBData.BeginLoadData()
                        ' BeginLoadData and EndLoadData suspend notifications and index upkeep
                        ' while Fill loads the rows.
                        dBAdap.Fill(dBData)
                        dBData.EndLoadData()
                        ' Was the MaxRows exceeded?
                        If dBData.Rows.Count > cache.MaxRows Then
                            ' Example: MaxRows 5000 with 5200 rows returned keeps the first 5000
                            ' and flags the item. If MaxRows is 0 and any row returns,
                            ' CopyToDataTable on the empty sequence throws and the general Catch
                            ' handles it.
                            cache.IsMaxRows = True
                            dBData = dBData.AsEnumerable.Take(cache.MaxRows).CopyToDataTable
                        End If

                        ' Store data result in the cache list
                        cache.MasterData = dBData
                        ' Add the new cache item to the collection
                        Me.CacheItemList.Add(cache)

                        cache.Finalise(AppErr,
                                       dBQueryID,
                                       Nothing, Nothing, Nothing, False)
                    Catch eSQL As Microsoft.Data.SqlClient.SqlException
                        ' Output to search object
                        cache.Finalise(AppErr,
                                       dBQueryID,
                                       Nothing, Nothing, eSQL, False)
                    Catch ex As Exception
                        ' Output to search object
                        cache.Finalise(AppErr,
                                       dBQueryID,
                                       Nothing, ex, Nothing, False)
                    Finally
                        ' Close off connection
                        If dBConn IsNot Nothing Then dBConn.CloseConn()
                        ' Dispose local objects
                        dBConn.Dispose()
                        ' Runs on both the success and the failure paths.
                        dBAdap.Dispose()
                    End Try
                    ' On failure the unfiltered item carrying the error is returned. ApplyLinq is
                    ' skipped.
                    If cache.Success = False Then Return cache
                End If

                ' Raised for both reused and newly fetched truncated items.
                If cache.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cache)

                ' The cache here either was available, or has been refreshed.
                Return cache.ApplyLinq(ClientID, ProjectID, TeamRoleID)

            Finally
                ' Turn off the hour glass
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
#End Region
    End Class
End Namespace
