Option Explicit On
Option Strict On

Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TeamRole

    ''' <summary>
    ''' Keeps one cache of TeamRole results per instance. Each Get either reuses a cached item that
    ''' covers the request or fetches a new one through usp_GetTeamRole.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TeamRole"

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID. No match or a duplicate both
                ' give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional ByVal TeamRoleID As Integer? = Nothing, Optional ByVal HasRoleKPI As Boolean = False, Optional ByVal HasQualityRating As Boolean = False) As CacheItem

            Dim cacheItem As New CacheItem(TeamRoleID, HasRoleKPI, HasQualityRating) With {
                .ProcName = "usp_GetTeamRole",
                .RootName = "TeamRole",
                .RootDisplayName = "TeamRole"
            }

            Dim exceptionMessage As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' Remove expired items.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Newest expiry first, so the most recently fetched covering item wins.
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

                    ' A truncated result lacks rows, so it can only answer the identical request.
                    If item.IsMaxRows Then

                        ' A search for concrete parameter values has resulted in a maxrows = true cached item.
                        ' Therefore we need to find an exact match for the parameters.
                        If Not ExactMatch(item.TeamRoleID, TeamRoleID) OrElse Not ExactMatch(item.HasRoleKPI, HasRoleKPI) OrElse Not ExactMatch(item.HasQualityRating, HasQualityRating) Then
                            Continue For
                        Else
                            cacheItem = item
                            Exit For
                        End If

                    Else

                        ' Search all cached items until we find the first one that has more or equal caching to the supplied parameter(s).

                        If item.TeamRoleID Is Nothing OrElse ExactMatch(item.TeamRoleID, TeamRoleID) Then
                            If Not item.HasRoleKPI OrElse item.HasRoleKPI = HasRoleKPI Then
                                If Not item.HasQualityRating OrElse item.HasQualityRating = HasQualityRating Then
                                    cacheItem = item
                                    Exit For
                                End If
                            End If
                        End If
                    End If


                Next

                ' If we have a cache for the procedure with the parameters that are already present or cache contains more parameters that have been called for, 
                ' then this should be used for Linq. Otherwise, a new cache is created.
                If cacheItem.MasterData Is Nothing Then

                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry and row limit are all read with the same key.
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTeamRole)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTeamRole)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTeamRole)

                    Dim connection As New Connection
                    Dim command As Microsoft.Data.SqlClient.SqlCommand
                    Dim dataAdaptor As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim dataTable As New DataTable
                    Dim executionId As Long = DateTime.Now.Ticks

                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If

                        command = New Microsoft.Data.SqlClient.SqlCommand With {
                                .Connection = connection.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = cacheItem.QueryTimeout,
                                .CommandText = cacheItem.ProcName
                            }

                        command.Parameters.AddRange(cacheItem.SQLParameters.ToArray())
                        dataAdaptor.SelectCommand = command

                        ' Load mode suspends notifications and constraint checks while Fill adds
                        ' rows.
                        dataTable.BeginLoadData()
                        dataAdaptor.Fill(dataTable)
                        dataTable.EndLoadData()

                        ' If the number of rowa in the returned datatable is one more than the max rows for the form, then we have the max number of rows. Trim off the final row.
                        Dim rowCount As Integer = dataTable.Rows.Count
                        ' Example: MaxRows 500 and 501 rows returned keeps 500 and sets IsMaxRows.
                        ' With MaxRows Nothing the comparison is not True, so nothing is trimmed.
                        If rowCount > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dataTable = dataTable.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        cacheItem.MasterData = dataTable

                        ' Reached only after a successful fill, so failed fetches are never
                        ' cached.
                        CacheItemList.Add(cacheItem)

                        cacheItem.Finalise(exceptionMessage, executionId, Nothing, Nothing, Nothing, False)

                    Catch ex As Microsoft.Data.SqlClient.SqlException

                        cacheItem.Finalise(exceptionMessage, executionId, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        cacheItem.Finalise(exceptionMessage, executionId, Nothing, ex, Nothing, False)

                    Finally

                        If connection IsNot Nothing Then
                            connection.CloseConn()
                        End If

                        connection.Dispose()
                        dataAdaptor.Dispose()

                    End Try

                    ' On failure the unfiltered item is returned so the caller can read its error
                    ' state.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If

                End If

                ' Fires for cache hits as well as new fetches.
                If cacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                ' API call was successful, so ready the linq version of master data.
                Return cacheItem.ApplyLinq(TeamRoleID, HasRoleKPI, HasQualityRating)

            Finally

                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

    End Class

    Public Class CacheExpiry

    End Class

End Namespace
