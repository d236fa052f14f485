Namespace DAL.Silos.Project_PipelinePerformanceByTeamRoleList

    Public Class API

        ''' <summary>
        ''' Belongs to each API instance, not shared, so a new API starts with an empty cache.
        ''' BlockingCollection lets concurrent Get calls add and take items.
        ''' </summary>
        Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Project_PipelinePerformanceByTeamRoleList"

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Report on projects and their corresponding pending activities by role.
        ''' </summary>
        ''' <param name="HasNoParentProject">Indicates that the project is a root or master project. Set to 0/false to get sub projects.</param>
        ''' <param name="ReportDate">The date for the report.</param>
        ''' <param name="InHouseKPIStatusID">Filters by the In House KPI status.</param>
        ''' <param name="RoleKPIStatusID">Filters by the Role KPI status.</param>
        ''' <param name="TeamRoleID">The id of the role to report on.</param>
        ''' <returns>Project_PipelinePerformanceByTeamRoleList cache item data in the form of a .NET DataTable.</returns>
        Public Function [Get](Optional HasNoParentProject As Boolean = Nothing,
                              Optional ReportDate As Date? = Nothing,
                              Optional InHouseKPIStatusID As Integer? = Nothing,
                              Optional RoleKPIStatusID As Integer? = Nothing,
                              Optional TeamRoleID As Integer? = Nothing) As CacheItem

            'return a new or existing cacheitem based on matching passed params 
            Dim item As New CacheItem(HasNoParentProject, ReportDate, InHouseKPIStatusID, RoleKPIStatusID, TeamRoleID) With {.ProcName = "usp_GetProject_PipelinePerformanceByTeamRoleList", .RootName = "Project_PipelinePerformanceByTeamRoleList", .RootDisplayName = "Project_PipelinePerformanceByTeamRoleList"}
            Dim strWhereClause As String = Nothing

            'just marks the last used date/time of the RENNONOR
            TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            ' The Finally below hides the busy indicator on every exit, including cache hits where
            ' it was never shown.
            Try

                'clean out any expired cache the item may have
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'look for existing cache item and get the data out instead
                For Each exist As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

                    ' Items are visited latest expiry first. A max-rows item holds only the first
                    ' MaxRows rows, so it cannot stand in for a wider query; reuse it only when
                    ' every parameter matches.
                    If exist.IsMaxRows Then
                        'only return a maxrows item if the criteria matches exactly
                        If Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(exist.HasNoParentProject, HasNoParentProject) _
                            OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(exist.ReportDate, ReportDate) _
                            OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(exist.InHouseKPIStatusID, InHouseKPIStatusID) _
                            OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(exist.RoleKPIStatusID, RoleKPIStatusID) _
                            OrElse Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(exist.TeamRoleID, TeamRoleID) Then
                            'if the criteria does not exactly match,
                            '  don't return this maxrows item, keep looking
                            Continue For
                        Else
                            'if it matches exactly, return the item
                            item = exist
                            Exit For
                        End If
                    End If

                    'return a cached item whose unset filter params cover the passed params
                    If exist.HasNoParentProject = HasNoParentProject AndAlso
                    TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(exist.ReportDate, ReportDate) AndAlso
                    (Not exist.InHouseKPIStatusID IsNot Nothing OrElse TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(exist.InHouseKPIStatusID, InHouseKPIStatusID)) AndAlso
                    (Not exist.RoleKPIStatusID IsNot Nothing OrElse TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(exist.RoleKPIStatusID, RoleKPIStatusID)) AndAlso
                    (Not exist.TeamRoleID IsNot Nothing OrElse TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(exist.TeamRoleID, TeamRoleID)) Then
                        ' A cached item whose KPI or role filter is Nothing holds all rows for
                        ' that column, so ApplyLinq can narrow it in memory. HasNoParentProject
                        ' and ReportDate are not filtered in memory and must match exactly.
                        item = exist
                        Exit For
                    End If

                Next

                'if there's no master data then we either found an expired cache
                '  or the correct cache but with unmatching params. no new cache has been created yet
                If item.MasterData Is Nothing Then

                    'setup the rest of the item properties
                    item.CacheItemID = Date.Now.Ticks
                    ' All three settings are read with the same id; change them together.
                    item.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_PipelinePerformanceByTeamRoleList)
                    item.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_PipelinePerformanceByTeamRoleList)
                    item.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_PipelinePerformanceByTeamRoleList)

                    Dim con As New DAL.Framework.Connection
                    Dim adp As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim cmd As Microsoft.Data.SqlClient.SqlCommand

                    Dim dt As New DataTable
                    Dim executionID As Long = Date.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on each read, so this list and
                    ' the one added to the command are separate; a SqlParameter can belong to only
                    ' one collection.
                    item.Parameters = item.SQLParameters

                    Try

                        'turn on the busy indicator if assigned
                        TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        'attempt to open the db
                        If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(con.ConnectionError)

                        'the command to execute against the db
                        cmd = New Microsoft.Data.SqlClient.SqlCommand With {
                            .Connection = con.Conn,
                            .CommandType = Data.CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }

                        'create the param items
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)

                        'get the data
                        adp.SelectCommand = cmd
                        ' BeginLoadData suspends constraint checks and index upkeep during Fill;
                        ' EndLoadData turns them back on and can throw if the rows break a
                        ' constraint.
                        dt.BeginLoadData()
                        adp.Fill(dt)
                        dt.EndLoadData()

                        'Test to see if the data returned is greater than MaxRows.
                        'If so copy only the number MaxRows into the cacheitem.MasterData datatable.
                        If dt.Rows.Count > item.MaxRows Then
                            ' Reached only when MaxRows has a value; a Nothing MaxRows makes the
                            ' comparison Nothing, which If treats as false. For example, 1,200
                            ' rows with MaxRows 1,000 keeps the first 1,000 in the order returned.
                            item.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
                        End If

                        ' Set before the item is added to the cache, so cached items always carry
                        ' data; a query that throws never reaches the list.
                        item.MasterData = dt

                        'now that we have the data add the new item to the cache list
                        CacheItemList.Add(item)

                        'log the execution
                        item.Finalise(strWhereClause, executionID, Nothing, Nothing, Nothing, False)

                    Catch ex As Microsoft.Data.SqlClient.SqlException

                        'log the execution of the failed proc
                        item.Finalise(strWhereClause, executionID, Nothing, Nothing, ex, False)

                    Catch ex As Exception

                        'log the execution of the failed proc
                        item.Finalise(strWhereClause, executionID, Nothing, ex, Nothing, False)

                    Finally

                        ' Runs whether Fill succeeded or threw, so the connection is closed on
                        ' every path.
                        If con IsNot Nothing Then con.CloseConn()
                        con.Dispose()
                        adp.Dispose()

                    End Try

                    'if the execution wasn't successful return the 
                    '  data table details instead of data
                    If Not item.Success Then Return item

                End If

                'if it is MaxRows data then call the client handler if assigned
                If item.IsMaxRows Then TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)

                ' Returns a filtered copy built from the caller's filters, so the cached
                ' MasterData is never handed out and a broader cached item is narrowed to this
                ' request.
                Return item.ApplyLinq(InHouseKPIStatusID, RoleKPIStatusID, TeamRoleID)

            Finally

                'stop the busy indicator
                TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        'CACHEEXISTS
        Default Public Overloads ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has this id. Ids are Ticks values, so two items
                ' created in the same tick would both fail the check.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

    End Class

End Namespace
