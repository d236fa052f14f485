' Serves the results of the usp_GetProjectEfficiency_ByProjectList stored procedure through an
' in-memory cache kept per API instance. Get first drops expired entries, then looks for a cached
' result whose filters cover the request. When none is found, it runs the procedure with the
' instance's credentials, caps the rows, caches the table and finalises the item. A served item is
' narrowed by ApplyLinq to the requested filters. Callbacks on RENNONOR show and hide a busy
' indicator and report row-capped results.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectEfficiency_ByProjectList

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Shared by every Get call on this instance; items are added only after the procedure
        ''' fills a table without throwing, and removed only by the expiry purge at the start of
        ''' Get.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ProjectEfficiency_ByProjectList"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item carries the ID; IDs are the DateTime.Now tick
                ' count taken when an item is fetched.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns either a cached item or a freshly fetched one, filtered by ApplyLinq in both
        ''' cases; a failed fetch returns the unfiltered, unsuccessful item instead.
        ''' </summary>
        Public Function [Get](Optional ClientID As Integer? = Nothing, Optional IsNotComplete As Boolean = False, Optional LocationID As Integer? = Nothing, Optional OfficeID As Integer? = Nothing, Optional OfficeID_ServiceLineID As Integer? = Nothing, Optional ProjectID As Integer? = Nothing, Optional TeamMemberUID As Integer? = Nothing, Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional IsComplete As Boolean = False, Optional IsTeamMemberActive As Boolean = False) As CacheItem

            ' Starts as the candidate for a fresh fetch and is replaced if the search below finds
            ' a cached item, which is how the MasterData check later tells a hit from a miss.
            Dim thisItem As New CacheItem(ClientID, IsNotComplete, LocationID, OfficeID, OfficeID_ServiceLineID, ProjectID, TeamMemberUID, DateFrom, DateTo, IsComplete, IsTeamMemberActive) With {
                    .ProcName = "usp_GetProjectEfficiency_ByProjectList",
                    .RootName = "ProjectEfficiency_ByProjectList",
                    .RootDisplayName = "ProjectEfficiency_ByProjectList"}

            Dim cacheArgID As String = Nothing

            ' Recorded on every call, hit or miss.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' Taking Count items from the underlying FIFO queue and re-adding the unexpired
                ' ones visits each item once; e.g. three items with one expired leave two.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' When several items match, the one with the latest expiry wins.
                For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)

                    ' A row-capped item lacks the rows beyond MaxRows, so narrowing it further
                    ' could miss data; it is reused only when every argument matches exactly.
                    If item.IsMaxRows Then

                        If Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) OrElse
                                Not GeneralHelpers.ExactMatch(item.IsNotComplete, IsNotComplete) OrElse
                                Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) OrElse
                                Not GeneralHelpers.ExactMatch(item.OfficeID, OfficeID) OrElse
                                Not GeneralHelpers.ExactMatch(item.OfficeID_ServiceLineID, OfficeID_ServiceLineID) OrElse
                                Not GeneralHelpers.ExactMatch(item.ProjectID, ProjectID) OrElse
                                Not GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) OrElse
                                Not GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) OrElse
                                Not GeneralHelpers.ExactMatch(item.DateTo, DateTo) OrElse
                                Not GeneralHelpers.ExactMatch(item.IsComplete, IsComplete) OrElse
                                Not GeneralHelpers.ExactMatch(item.IsTeamMemberActive, IsTeamMemberActive) Then
                            Continue For
                        End If

                        thisItem = item
                        Exit For

                    Else

                        ' An uncapped item serves any request at least as narrow as its own
                        ' filters, since a Nothing filter on the item acts as a wildcard. Example:
                        ' cached ClientID 5 with no ProjectID serves a request for ClientID 5 and
                        ' ProjectID 12, which ApplyLinq then narrows; a request for ClientID 7
                        ' does not match.
                        If item.ClientID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                            ' Flags work the same way: an item fetched with IsNotComplete False
                            ' serves both values, one fetched with True serves only True.
                            If Not item.IsNotComplete OrElse item.IsNotComplete = IsNotComplete Then
                                If item.LocationID Is Nothing OrElse GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
                                    If item.OfficeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.OfficeID, OfficeID) Then
                                        If item.OfficeID_ServiceLineID Is Nothing OrElse GeneralHelpers.ExactMatch(item.OfficeID_ServiceLineID, OfficeID_ServiceLineID) Then
                                            If item.ProjectID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ProjectID, ProjectID) Then
                                                If item.TeamMemberUID Is Nothing OrElse GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) Then
                                                    ' Dates are never wildcards, because ApplyLinq is
                                                    ' not given the date range to re-apply.
                                                    If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then
                                                        If Not item.IsComplete OrElse item.IsComplete = IsComplete Then
                                                            If Not item.IsTeamMemberActive OrElse item.IsTeamMemberActive = IsTeamMemberActive Then
                                                                thisItem = item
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

                ' MasterData is still Nothing only when no cached item was chosen, so this is the
                ' cache-miss path.
                If thisItem.MasterData Is Nothing Then

                    ' This tick count becomes the ID that CacheExists looks up.
                    thisItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry minutes and row cap are read for this procedure from
                    ' RENNONOR.DataLayer on each miss.
                    thisItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectEfficiency_ByProjectList)
                    thisItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectEfficiency_ByProjectList)
                    thisItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectEfficiency_ByProjectList)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim Adp As New SqlDataAdapter
                    Dim Dt As New DataTable
                    Dim UID As Long = DateTime.Now.Ticks

                    thisItem.Parameters = thisItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception carrying the connection's error text,
                        ' which the general Catch hands to Finalise.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        With cmd
                            cmd = New SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = thisItem.QueryTimeout,
                                .CommandText = thisItem.ProcName
                            }
                            cmd.Parameters.AddRange(thisItem.SQLParameters.ToArray)
                            Adp.SelectCommand = cmd
                            Dt.BeginLoadData()
                            Adp.Fill(Dt)
                            Dt.EndLoadData()
                            ' Extra rows are dropped and the item is flagged; e.g. with a cap of
                            ' 1000 and 1500 rows returned, the first 1000 are kept and IsMaxRows
                            ' is True.
                            If Dt.Rows.Count > thisItem.MaxRows Then
                                thisItem.IsMaxRows = True
                                Dt = Dt.AsEnumerable.Take(thisItem.MaxRows.Value).CopyToDataTable
                            End If
                            thisItem.MasterData = Dt
                            ' Added before Finalise, so only a table filled without throwing is
                            ' cached.
                            CacheItemList.Add(thisItem)
                            thisItem.Finalise(cacheArgID, UID, Nothing, Nothing, Nothing, False)

                        End With

                    Catch ex_sql As SqlException

                        ' SQL errors and other errors go to Finalise in separate argument
                        ' positions; its Success flag is checked after the Try.
                        thisItem.Finalise(cacheArgID, UID, Nothing, Nothing, ex_sql, False)

                    Catch ex As Exception

                        thisItem.Finalise(cacheArgID, UID, Nothing, ex, Nothing, False)

                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        Adp.Dispose()
                    End Try

                    ' A failed fetch is returned without filtering; the outer Finally still hides
                    ' the hourglass.
                    If Not thisItem.Success Then
                        Return thisItem
                    End If

                End If

                ' Runs for both fresh and cached capped items, so the handler is called each time
                ' a capped result is served.
                If thisItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(thisItem)
                End If

                ' Narrows the rows to this request's filters; dates are left out because the match
                ' step already required them to be equal.
                Return thisItem.ApplyLinq(ClientID, IsNotComplete, LocationID, OfficeID, OfficeID_ServiceLineID, ProjectID, TeamMemberUID, IsComplete, IsTeamMemberActive)

            Finally

                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class

End Namespace
