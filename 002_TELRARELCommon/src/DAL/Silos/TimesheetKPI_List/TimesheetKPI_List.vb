' Serves TimesheetKPI_List rows through a per-instance cache placed in front of the
' usp_GetTimesheetKPI_List stored procedure. Get purges expired entries and searches the cache
' using seven filters. On a miss it opens a connection from the constructor credentials, fills and
' caps a DataTable and stores the new item. The item is then narrowed by ApplyLinq using the five
' filters that are not dates.
Imports System.Data
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TimesheetKPI_List
    Public Class API
        ''' <summary>
        ''' Read only when Get has to query the database.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TimesheetKPI_List"
        ''' <summary>
        ''' True only when exactly one cached item has this id; duplicates give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' DateFrom and DateTo must always match a cached item exactly, while the other five
        ''' filters can be served from a broader cached result.
        ''' </summary>
        Public Function [Get](Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional IsMissingHours As Boolean = False, Optional JobTitleGroupID As Integer? = Nothing, Optional LocationID As Integer? = Nothing, Optional ParentUserGroupID As Integer? = Nothing, Optional TeamMemberUID As Integer? = Nothing) As CacheItem
            Dim result As New CacheItem(DateFrom, DateTo, IsMissingHours, JobTitleGroupID, LocationID, ParentUserGroupID, TeamMemberUID)
            result.ProcName = "usp_GetTimesheetKPI_List"
            result.RootName = "TimesheetKPI_List"
            result.RootDisplayName = "TimesheetKPI_List"

            Dim cacheUserName As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' Each current item passes once through the FIFO-backed collection and is re-added
                ' only if its ExpiryDateTime is still ahead of now.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Newest expiry first, so the most recent matching entry is reused.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' A truncated result can answer only a request identical in all seven filters,
                    ' because rows beyond MaxRows were never kept.
                    If item.IsMaxRows = True Then
                        If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) = False _
                        OrElse GeneralHelpers.ExactMatch(item.DateTo, DateTo) = False _
                        OrElse GeneralHelpers.ExactMatch(item.IsMissingHours, IsMissingHours) = False _
                        OrElse GeneralHelpers.ExactMatch(item.JobTitleGroupID, JobTitleGroupID) = False _
                        OrElse GeneralHelpers.ExactMatch(item.LocationID, LocationID) = False _
                        OrElse GeneralHelpers.ExactMatch(item.ParentUserGroupID, ParentUserGroupID) = False _
                        OrElse GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) = False Then
                            Continue For
                        End If
                        result = item
                        Exit For
                    Else
                        ' A complete item must share both dates; each other filter is a superset
                        ' check. An item cached with LocationID Nothing answers a request for
                        ' LocationID 7, and ApplyLinq is then given 7 to narrow its rows.
                        If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then
                            ' A cached True answers only a True request; a cached False answers
                            ' either value.
                            If item.IsMissingHours = False OrElse item.IsMissingHours = IsMissingHours Then
                                If item.JobTitleGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(item.JobTitleGroupID, JobTitleGroupID) Then
                                    If item.LocationID Is Nothing OrElse GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
                                        If item.ParentUserGroupID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ParentUserGroupID, ParentUserGroupID) Then
                                            If item.TeamMemberUID Is Nothing OrElse GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) Then
                                                result = item
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' Cached items always have MasterData, so Nothing here means no match and a
                ' database fetch follows.
                If result.MasterData Is Nothing Then
                    result.CacheItemID = Date.Now.Ticks
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTimesheetKPI_List)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTimesheetKPI_List)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTimesheetKPI_List)

                    Dim dataConnection As New Connection
                    Dim sqlCommand As SqlCommand
                    Dim sqlDataAdapter As New SqlDataAdapter
                    Dim result_masterData As New DataTable
                    Dim queryLogID As Long = Date.Now.Ticks

                    result.Parameters = result.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not (dataConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
                            Throw New Exception(dataConnection.ConnectionError)
                        End If

                        sqlCommand = New SqlCommand
                        sqlCommand.Connection = dataConnection.Conn()
                        sqlCommand.CommandType = CommandType.StoredProcedure
                        sqlCommand.CommandTimeout = result.QueryTimeout
                        sqlCommand.CommandText = result.ProcName
                        sqlCommand.Parameters.AddRange(result.SQLParameters.ToArray)

                        sqlDataAdapter.SelectCommand = sqlCommand
                        result_masterData.BeginLoadData()
                        sqlDataAdapter.Fill(result_masterData)
                        result_masterData.EndLoadData()

                        ' Keeps the first MaxRows rows and flags the item, which limits its later
                        ' reuse to identical requests.
                        If result_masterData.Rows.Count > result.MaxRows Then
                            result.IsMaxRows = True
                            result_masterData = result_masterData.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If

                        result.MasterData = result_masterData
                        ' Reached only after a successful fill, so failed requests are not stored.
                        CacheItemList.Add(result)

                        result.Finalise(cacheUserName, queryLogID)

                    Catch ex As SqlException
                        result.Finalise(cacheUserName, queryLogID, Nothing, Nothing, ex)
                    Catch ex As Exception
                        result.Finalise(cacheUserName, queryLogID, Nothing, ex, Nothing)
                    Finally
                        If Not (dataConnection Is Nothing) Then
                            dataConnection.CloseConn()
                        End If
                        dataConnection.Dispose()
                        sqlDataAdapter.Dispose()
                    End Try

                    ' Failed fetches are returned unfiltered, without the max-rows handler or
                    ' ApplyLinq.
                    If result.Success = False Then
                        Return result
                    End If
                End If

                If result.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                ' Dates are left out because any item reaching this line was fetched or matched
                ' with exactly the requested DateFrom and DateTo.
                Return result.ApplyLinq(IsMissingHours, JobTitleGroupID, LocationID, ParentUserGroupID, TeamMemberUID)

            Finally
                ' Runs on every exit, cache hits included.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry

    End Class

End Namespace
