' Caches the rows returned by the usp_GetProject_List stored procedure, one item per combination
' of filter arguments, and serves later calls from those items where it can. Get first drops
' expired items from the shared collection. It then looks for an item that can answer the request,
' or else runs the procedure with the stored credentials, truncates the result to MaxRows and adds
' it. Either way, the chosen item is narrowed with ApplyLinq using the caller's filters. Hourglass
' callbacks wrap the work, and a max-rows callback fires whenever the item was truncated.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.Project_List

Public Class API

    ''' <summary>
    ''' Set once by the constructor and read on every cache miss to open the database connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials as AppDBCredentials
    ''' <summary>
    ''' Shared by every call to Get on this instance; items are added only after their data has
    ''' loaded, and expired ones are removed at the start of each Get.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Project_List"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one item carries the id, so zero matches and duplicate ids
            ' both give False.
            CacheExists = CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property


    Public Sub New ( _ 
        appDbCredentials as AppDBCredentials
    )
        _appDbCredentials = appDbCredentials 
    End Sub
    
    ''' <summary>
    ''' Every filter defaults to Nothing, and HasNoParentProject defaults to False; either default
    ''' means the caller is not filtering on that value.
    ''' </summary>
    Public Function [Get]( _
        Optional AssignedToUID As Integer? = Nothing, _
        Optional ClientID As Integer? = Nothing, _
        Optional FilterTaxYear As Integer? = Nothing, _
        Optional OfficeID As Integer? = Nothing, _
        Optional ProjectComplexityID As Integer? = Nothing, _
        Optional ProjectTypeID As Integer? = Nothing, _
        Optional TaxAuthorityID As Integer? = Nothing, _
        Optional AdminUID As Integer? = Nothing, _
        Optional TaxContactUID As Integer? = Nothing, _
        Optional FilterWorkflowStatusID As Integer? = Nothing, _
        Optional ProjectStatusID As Integer? = Nothing, _
        Optional HasNoParentProject As Boolean = False, _
        Optional TeamMemberUID As Integer? = Nothing, _
        Optional CompletedDateFrom As Date? = Nothing, _
        Optional CompletedDateTo As Date? = Nothing _
    ) As CacheItem

        ' Holds the caller's arguments and is returned only on a miss. Cached items always have
        ' MasterData set before they are added, so the MasterData check further down tells a hit
        ' from this new item.
        Dim cached = New CacheItem( _
            AssignedToUID, _
            ClientID, _
            FilterTaxYear, _
            OfficeID, _
            ProjectComplexityID, _
            ProjectTypeID, _
            TaxAuthorityID, _
            AdminUID, _
            TaxContactUID, _
            FilterWorkflowStatusID, _
            ProjectStatusID, _
            HasNoParentProject, _
            TeamMemberUID, _
            CompletedDateFrom, _
            CompletedDateTo _
        )

        With cached
            .ProcName = "usp_GetProject_List"
            .RootName = "Project_List" 
            .RootDisplayName = "Project_List"
        End With

        Dim successMessage As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' remove any expired cache items
            For n = 1 To CacheItemList.Count
                ' The loop runs once for each item counted at the start; each item is taken out
                ' and put back only if it has not yet expired. If TryTake fails, taken stays
                ' Nothing and AndAlso skips the expiry check.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Deferred query, enumerated by the loop below; items with the latest expiry are tried
            ' first, so the most recently loaded match wins.
            Dim candidates =
                (From item In CacheItemList
                 Order By item.ExpiryDateTime Descending)

            ' check for cache hit
            For Each item In candidates

                ' A truncated item may be missing rows, so it is reused only when all fifteen
                ' arguments match exactly; any difference skips it without trying the looser test
                ' below.
                If item.IsMaxRows Then

                    If Not ExactMatch(item.AssignedToUID, AssignedToUID) _
                        OrElse Not ExactMatch(item.ClientID, ClientID) _
                        OrElse Not ExactMatch(item.FilterTaxYear, FilterTaxYear) _
                        OrElse Not ExactMatch(item.OfficeID, OfficeID) _
                        OrElse Not ExactMatch(item.ProjectComplexityID, ProjectComplexityID) _
                        OrElse Not ExactMatch(item.ProjectTypeID, ProjectTypeID) _
                        OrElse Not ExactMatch(item.TaxAuthorityID, TaxAuthorityID) _
                        OrElse Not ExactMatch(item.AdminUID, AdminUID) _
                        OrElse Not ExactMatch(item.TaxContactUID, TaxContactUID) _
                        OrElse Not ExactMatch(item.FilterWorkflowStatusID, FilterWorkflowStatusID) _
                        OrElse Not ExactMatch(item.ProjectStatusID, ProjectStatusID) _
                        OrElse Not ExactMatch(item.HasNoParentProject, HasNoParentProject) _
                        OrElse Not ExactMatch(item.TeamMemberUID, TeamMemberUID) _
                        OrElse Not ExactMatch(item.CompletedDateFrom, CompletedDateFrom) _
                        OrElse Not ExactMatch(item.CompletedDateTo, CompletedDateTo) _
                    Then                 
                        Continue For
                    Else
                        cached = item
                        Exit For
                    End If

                End If        

                ' For complete items, a Nothing filter on the cached side works as a wildcard,
                ' because ApplyLinq narrows the rows afterwards. For example, an item loaded with
                ' ClientID Nothing serves a request for ClientID 5. The tax year, workflow status,
                ' team member and date filters are not passed to ApplyLinq, so they must match
                ' exactly. A cached HasNoParentProject of False serves either request, while True
                ' serves only True.
                If (
                    (item.AssignedToUID Is Nothing OrElse ExactMatch(item.AssignedToUID, AssignedToUID)) _
                    AndAlso (item.ClientID Is Nothing OrElse ExactMatch(item.ClientID, ClientID)) _
                    AndAlso (ExactMatch(item.FilterTaxYear, FilterTaxYear)) _
                    AndAlso (item.OfficeID Is Nothing OrElse ExactMatch(item.OfficeID, OfficeID)) _
                    AndAlso (item.ProjectComplexityID Is Nothing OrElse ExactMatch(item.ProjectComplexityID, ProjectComplexityID)) _
                    AndAlso (item.ProjectTypeID Is Nothing OrElse ExactMatch(item.ProjectTypeID, ProjectTypeID)) _
                    AndAlso (item.TaxAuthorityID Is Nothing OrElse ExactMatch(item.TaxAuthorityID, TaxAuthorityID)) _
                    AndAlso (item.AdminUID Is Nothing OrElse ExactMatch(item.AdminUID, AdminUID)) _
                    AndAlso (item.TaxContactUID Is Nothing OrElse ExactMatch(item.TaxContactUID, TaxContactUID)) _
                    AndAlso (ExactMatch(item.FilterWorkflowStatusID, FilterWorkflowStatusID)) _
                    AndAlso (item.ProjectStatusID Is Nothing OrElse ExactMatch(item.ProjectStatusID, ProjectStatusID)) _
                    AndAlso (Not item.HasNoParentProject OrElse item.HasNoParentProject = HasNoParentProject) _
                    AndAlso (ExactMatch(item.TeamMemberUID, TeamMemberUID)) _
                    AndAlso (ExactMatch(item.CompletedDateFrom, CompletedDateFrom)) _
                    AndAlso (ExactMatch(item.CompletedDateTo, CompletedDateTo))
                ) Then

                    cached = item
                    Exit For

                End If

            Next

            If cached.MasterData Is Nothing Then

                With cached
                    ' The current tick count becomes the identifier that CacheExists looks up.
                    .CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row limit are read per procedure from the data layer,
                    ' not fixed here.
                    .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_List)
                    .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_List)
                    .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_List)
                End With      

                Dim conn As New Connection
                Dim [cmd] As Microsoft.Data.SqlClient.SqlCommand
                Dim sqlDA As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dt As New DataTable

                Dim performanceLogID As Long = Date.Now.Ticks

                ' set cache item input parameter values
                cached.Parameters = cached.SQLParameters
                
                Try

                    ' Null-conditional, so nothing happens when no handler is attached.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception carrying the connection's error
                    ' text, which the general Catch below passes to Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    [cmd] = New Microsoft.Data.SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = System.Data.CommandType.StoredProcedure,
                        .CommandTimeout = cached.QueryTimeout,
                        .CommandText = cached.ProcName
                    }

                    [cmd].Parameters.AddRange(cached.SQLParameters.ToArray())
                    sqlDA.SelectCommand = [cmd]

                    ' BeginLoadData suspends notifications and constraint checks while Fill loads
                    ' the rows, and EndLoadData restores them.
                    dt.BeginLoadData()
                    sqlDA.Fill(dt)
                    dt.EndLoadData()

                    ' handle limit exceeded
                    If dt.Rows.Count > cached.MaxRows Then
                        ' For example, if MaxRows is 500 and 620 rows come back, the item is
                        ' flagged and keeps the first 500. If MaxRows is Nothing, the comparison
                        ' gives Nothing and If treats that as False, so no rows are cut.
                        cached.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(cached.MaxRows.Value).CopyToDataTable
                    End If

                    ' The item joins the cache only after a successful fill; a failed query is
                    ' never cached.
                    cached.MasterData = dt
                    CacheItemList.Add(cached)

                    ' Finalise takes SQL errors and other errors in different argument positions;
                    ' a success passes neither.
                    cached.Finalise(successMessage, performanceLogID, Nothing, Nothing, Nothing, False)

                Catch ex As Microsoft.Data.SqlClient.SqlException

                    cached.Finalise(successMessage, performanceLogID, Nothing, Nothing, ex, False)

                Catch ex As Exception    

                    cached.Finalise(successMessage, performanceLogID, Nothing, ex, Nothing, False)

                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    ' Runs whether or not the fill succeeded, so the connection and adapter are
                    ' released on every path.
                    conn.Dispose() 
                    sqlDA.Dispose()                            
                End Try

                ' On failure, the item is returned unfiltered so the caller can read its Success
                ' state.
                If Not cached.Success Then Return cached

            End If

            ' Runs for truncated items on both cache hits and fresh loads, so the caller is told
            ' each time the rows are incomplete.
            If cached.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(cached)
            End If

            ' Only the filters that the matching step may have treated as wildcards are applied
            ' here; the rest were already enforced, either by the procedure or by exact matching.
            Return cached.ApplyLinq( _
                AssignedToUID, _
                ClientID, _
                OfficeID, _
                ProjectComplexityID, _
                ProjectTypeID, _
                TaxAuthorityID, _
                AdminUID, _
                TaxContactUID, _
                ProjectStatusID, _
                HasNoParentProject _
            )

        Finally 
            ' Runs on every exit, including the early failure return, exceptions, and cache hits
            ' where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

Public Class CacheExpiry
    
End Class

End Namespace
