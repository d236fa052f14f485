' Serves the results of the usp_GetLegacyProject_List stored procedure through an in-memory cache
' held by each API instance. Each Get call first drops expired items, then looks for a cached item
' whose parameters cover the request, checking the latest expiry first. Only on a miss does it
' open a connection with the stored credentials, run the procedure, cap the rows at the configured
' maximum and add the result to the cache. Every successful result, cached or fresh, is narrowed
' to the requested filters by ApplyLinq before it is returned. The second Get overload calls the
' first and keeps only the rows of one project.
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.LegacyProject_List

    ''' <summary>
    ''' This class exposes all calls to the usp_GetLegacyProject_List sproc. It uses the CacheItem class to define each cache item and its properties.
    ''' In order for a SELECT to be made, the DAL Framework will:
    ''' 1. check the Cache based on the cache key parameters and execute any expiry criteria
    ''' 2. if the item is not in the Cache, query the database and add the result to the Cache
    ''' </summary>
    Public Class API


        ''' <summary>
        ''' Credentials passed to OpenConn for each query that a cache miss triggers.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub


        ''' <summary>
        ''' Shared by every Get call on this instance; Get prunes expired items from it before each
        ''' lookup.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "LegacyProject_List"


        ''' <summary>
        '''   Determines if a cache item already exists based on its ID.
        '''   Returns True if it does exist, otherwise False.
        ''' </summary>
        ''' <param name="id">Unique identifier for the cache item.</param>
        ''' <returns>Boolean indicating whether or not the cache item already exists.</returns>
        Public Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item carries the id; the ids come from
                ' DateTime.Now.Ticks when an item is first loaded.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        ''' <summary>
        ''' If the Cache Item is not already present in the Cache it will be retrieved from the db.
        ''' </summary>
        Public Function [Get](Optional AdminUID As Integer? = Nothing, Optional FileHolderUID As Integer? = Nothing, Optional ProjectComplexityID As Integer? = Nothing, Optional ProjectTypeID As Integer? = Nothing, Optional TaxContactUID As Integer? = Nothing, Optional FilterTaxYear As Integer? = Nothing, Optional ClientID As Integer? = Nothing, Optional OfficeID As Integer? = Nothing, Optional LegacyProjectStatusID As Integer? = Nothing, Optional IsConvertible As Boolean = False, Optional TeamMemberUID As Integer? = Nothing) As CacheItem


            Dim cacheItem As New CacheItem(AdminUID, FileHolderUID, ProjectComplexityID, ProjectTypeID, TaxContactUID, FilterTaxYear, ClientID, OfficeID, LegacyProjectStatusID, IsConvertible, TeamMemberUID)
            cacheItem.ProcName = "usp_GetLegacyProject_List"
            cacheItem.RootName = "LegacyProject_List"
            cacheItem.RootDisplayName = "LegacyProject_List"

            Dim _SProc As String = Nothing


            ' Updated on every call, whether it is served from the cache or from the database.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' The count is read once, so each item present at the start is taken once and put
                ' back only if it has not yet expired. If TryTake finds nothing, AndAlso skips the
                ' expiry check on the Nothing item.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Ordering by expiry descending means the most recently loaded matching item wins.
                For Each item In (From cached In CacheItemList
                                  Order By cached.ExpiryDateTime Descending)


                    ' A truncated item may be missing rows that a narrower request needs, so it is
                    ' reused only when every parameter is identical, including Nothing against
                    ' Nothing.
                    If item.IsMaxRows Then

                        ' IsConvertible is wrapped as a nullable so it can be compared with the
                        ' item's nullable field.
                        If ExactMatch(item.AdminUID, AdminUID) AndAlso ExactMatch(item.FileHolderUID, FileHolderUID) AndAlso ExactMatch(item.ProjectComplexityID, ProjectComplexityID) AndAlso ExactMatch(item.ProjectTypeID, ProjectTypeID) AndAlso ExactMatch(item.TaxContactUID, TaxContactUID) AndAlso ExactMatch(item.FilterTaxYear, FilterTaxYear) AndAlso ExactMatch(item.ClientID, ClientID) AndAlso ExactMatch(item.OfficeID, OfficeID) AndAlso ExactMatch(item.LegacyProjectStatusID, LegacyProjectStatusID) AndAlso ExactMatch(item.IsConvertible, New Boolean?(IsConvertible)) AndAlso ExactMatch(item.TeamMemberUID, TeamMemberUID) Then
                            'The maxrows was reached so the cachedata cannot be removed. The data cannot be widened therefore check for an exact match.
                            cacheItem = item
                            Exit For
                        End If

                    Else

                        'A cached item without a value for a parameter matches any value of that parameter.
                        If item.AdminUID Is Nothing OrElse ExactMatch(item.AdminUID, AdminUID) Then
                            ' A Nothing parameter on the cached item means it was loaded for all
                            ' values. For example, a request for ClientID 7 can reuse an item
                            ' stored with ClientID Nothing; ApplyLinq later narrows it to client
                            ' 7.
                            If item.FileHolderUID Is Nothing OrElse ExactMatch(item.FileHolderUID, FileHolderUID) Then
                                If item.ProjectComplexityID Is Nothing OrElse ExactMatch(item.ProjectComplexityID, ProjectComplexityID) Then
                                    If item.ProjectTypeID Is Nothing OrElse ExactMatch(item.ProjectTypeID, ProjectTypeID) Then
                                        If item.TaxContactUID Is Nothing OrElse ExactMatch(item.TaxContactUID, TaxContactUID) Then
                                            ' Unlike the parameters around it, FilterTaxYear must
                                            ' match exactly, and ApplyLinq is not given it to
                                            ' narrow by.
                                            If ExactMatch(item.FilterTaxYear, FilterTaxYear) Then
                                                If item.ClientID Is Nothing OrElse ExactMatch(item.ClientID, ClientID) Then
                                                    If item.OfficeID Is Nothing OrElse ExactMatch(item.OfficeID, OfficeID) Then
                                                        If item.LegacyProjectStatusID Is Nothing OrElse ExactMatch(item.LegacyProjectStatusID, LegacyProjectStatusID) Then
                                                            ' A Nothing IsConvertible on the item matches either
                                                            ' request value; a differing value skips to the next
                                                            ' item.
                                                            If item.IsConvertible IsNot Nothing Then
                                                                If item.IsConvertible = IsConvertible Then
                                                                Else
                                                                    Continue For
                                                                End If
                                                            End If
                                                            ' TeamMemberUID must also match exactly, since
                                                            ' ApplyLinq does not filter by it.
                                                            If ExactMatch(item.TeamMemberUID, TeamMemberUID) Then
                                                                cacheItem = item
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If


                    End If

                Next

                ' MasterData is still Nothing only when no cached item matched, because items
                ' enter the list after MasterData is set.
                If cacheItem.MasterData Is Nothing Then

                    ' Timeout, expiry and row cap are read per procedure from DataLayer settings.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetLegacyProject_List)
                    cacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetLegacyProject_List)
                    cacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetLegacyProject_List)

                    Dim dbc As New Framework.Connection()
                    Dim cmd As SqlCommand, sda As New SqlDataAdapter(), dst As New DataTable
                    Dim logTimeStart As Long

                    logTimeStart = DateTime.Now.Ticks

                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        ' Called only when a handler is assigned; the matching hide call sits in
                        ' the outer Finally, so it also runs on cache hits.
                        ShowDALHourGlass?.Invoke()

                        ' Open the new connection to the database
                        If dbc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            ' A failed connection is raised here so that the general Catch records
                            ' it on the item through Finalise.
                            Throw New Exception(dbc.ConnectionError)
                        Else
                            cmd = New SqlCommand With {
                                .Connection = dbc.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = cacheItem.QueryTimeout,
                                .CommandText = cacheItem.ProcName
                            }
                            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                            sda.SelectCommand = cmd
                            ' Loading is suspended during Fill and resumed straight after, so the
                            ' table's checks and notifications run once at the end.
                            dst.BeginLoadData()


                            sda.Fill(dst)
                            dst.EndLoadData()

                            ' For example, with MaxRows 500 and 620 rows returned, the item is
                            ' flagged IsMaxRows and keeps only the first 500 rows.
                            If dst.Rows.Count > cacheItem.MaxRows Then
                                cacheItem.IsMaxRows = True
                                dst = (From row As DataRow In dst.AsEnumerable
                                       Take cacheItem.MaxRows.Value).CopyToDataTable
                            End If

                            cacheItem.MasterData = dst

                            ' The item is cached only after a successful fill, before Finalise
                            ' logs the timing.
                            CacheItemList.Add(cacheItem)

                            cacheItem.Finalise(_SProc, logTimeStart, , , , False)

                        End If

                    Catch ex As SqlException

                        ' SQL errors and other errors go into different Finalise arguments.
                        cacheItem.Finalise(_SProc, logTimeStart, , , ex, False)

                    Catch ex As Exception

                        cacheItem.Finalise(_SProc, logTimeStart, , ex, , False)

                    Finally
                        If dbc IsNot Nothing Then
                            dbc.CloseConn()
                        End If
                        dbc.Dispose()

                        sda.Dispose()

                    End Try


                    ' A failed item is returned as it is, without being cached and without
                    ' ApplyLinq.
                    If cacheItem.Success = False Then
                        Return cacheItem
                    End If

                End If

                ' The handler fires for both fresh and cached truncated results.
                If cacheItem.IsMaxRows Then HandleDALIsMaxRows?.Invoke(cacheItem)

                Return cacheItem.ApplyLinq(AdminUID, FileHolderUID, ProjectComplexityID, ProjectTypeID, TaxContactUID, ClientID, OfficeID, LegacyProjectStatusID, IsConvertible)

            Finally
                HideDALHourGlass?.Invoke()

            End Try

        End Function

        ''' <summary>
        ''' The legacy projects of one project, as Project.Details asks for them: the client's list
        ''' (narrowed by project type) with only the rows whose PROJECTID is projectID. The other
        ''' arguments are the ones that caller names; they narrow nothing.
        ''' </summary>
        Public Function [Get](clientBoxID As Integer?, clientID As Integer?, fromDate As Date?, legacyProjectID As Integer?, legacyProjectTypeID As Integer?, projectID As Integer?, projectTypeID As Integer?, toDate As Date?, userID As Integer?) As CacheItem
            ' Loads or reuses the list for this client and project type only; the other arguments
            ' are not passed on.
            Dim result As CacheItem = [Get](ProjectTypeID:=projectTypeID, ClientID:=clientID)
            ' Without a projectID, the broad list is returned unfiltered.
            If Not result.Success OrElse projectID Is Nothing Then Return result
            ' Clone copies the table's columns but no rows. The new item copies the source's id,
            ' expiry and names, and it is not added to the cache.
            Dim filtered As New CacheItem(Nothing, Nothing, Nothing, projectTypeID, Nothing, Nothing, clientID, Nothing, Nothing, False, Nothing) With {
                .CacheItemID = result.CacheItemID, .ExpiryDateTime = result.ExpiryDateTime, .ProcName = result.ProcName,
                .RootName = result.RootName, .RootDisplayName = result.RootDisplayName, .MasterData = result.MasterData.Clone()}
            For Each row As DataRow In result.MasterData.Rows
                ' For example, with projectID 42 only the rows whose PROJECTID ExactMatch finds
                ' equal to 42 are copied into the new table.
                If ExactMatch(row.Field(Of Integer?)(Fields.PROJECTID), projectID) Then filtered.MasterData.ImportRow(row)
            Next
            Return filtered
        End Function

    End Class

End Namespace
