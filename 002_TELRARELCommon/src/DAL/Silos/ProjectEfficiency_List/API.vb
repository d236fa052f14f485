' Serves rows of the usp_GetProjectEfficiency_List stored procedure through an in-memory cache
' held by each API instance. Get first drops expired entries. It then looks for a cached table
' that either matches every argument or, when not truncated, covers a broader filter. Only on a
' miss does it open a connection with the stored credentials, run the procedure and cache the
' table. The cached or fresh table is then narrowed by ApplyLinq to the requested filters, and
' CacheExists lets callers check for an entry by its id.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectEfficiency_List
Public Class API

#Region "rest of the code"

    ''' <summary>
    ''' Used only when Get misses the cache, to open a connection for that one fetch.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' List of cached results
    ''' </summary>
    ''' <remarks>Each entry is a different data table (since the parameters change)</remarks>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    ''' <summary>
    ''' Name of the cache (in this case, the name of the silo)
    ''' </summary>
    Friend Property CacheName As String = "ProjectEfficiency_List"

    ''' <summary>
    ''' Check if a cache exists
    ''' </summary>
    ''' <param name="id">Unique key</param>
    ''' <remarks>Each entry is a different data table (since the parameters change), so the unique key is different for each array (that is, for each stored procedure call)</remarks>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Counts matches rather than testing for any, so the result is True only when exactly
            ' one entry carries the id; ids are taken from DateTime.Now.Ticks at fetch time.
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' GET - SQL Object class
    ''' </summary>
    ''' <param name="IsNotComplete">SQL Parameter</param>
    ''' <param name="ProjectID">SQL Parameter</param>
    ''' <param name="TeamMemberUID">SQL Parameter</param>
    ''' <param name="TeamRoleID">SQL Parameter</param>
    ''' <param name="ClientID">SQL Parameter</param>
    ''' <param name="LocationID">SQL Parameter</param>
    ''' <param name="OfficeID">SQL Parameter</param>
    ''' <param name="OfficeID_ServiceLineID">SQL Parameter</param>
    ''' <param name="DateFrom">SQL Parameter</param>
    ''' <param name="DateTo">SQL Parameter</param>
    ''' <param name="IsComplete">SQL Parameter</param>
    ''' <param name="IsTeamMemberActive">SQL Parameter</param>
    ''' <returns>DataTable</returns>
    ''' <remarks>SQL Call: usp_GetProjectEfficiency_List</remarks>
    Public Function [Get](Optional IsNotComplete As Boolean = Nothing _
    ,Optional ProjectID As Integer? = Nothing _
    ,Optional TeamMemberUID As Integer? = Nothing _
    ,Optional TeamRoleID As Integer? = Nothing _
    ,Optional ClientID As Integer? = Nothing _
    ,Optional LocationID As Integer? = Nothing _
    ,Optional OfficeID As Integer? = Nothing _
    ,Optional OfficeID_ServiceLineID As Integer? = Nothing _
    ,Optional DateFrom As DateTime? = Nothing _
    ,Optional DateTo As DateTime? = Nothing _
    ,Optional IsComplete As Boolean = Nothing _
    ,Optional IsTeamMemberActive As Boolean = Nothing) As CacheItem


        ' Built from the arguments up front so a miss can use it directly; a hit replaces it with
        ' the cached entry. Optional Boolean arguments left out arrive as False, since Nothing
        ' converts to False for a non-nullable Boolean.
        Dim newCache As New CacheItem(IsNotComplete _
                        , ProjectID _
                        , TeamMemberUID _
                        , TeamRoleID _
                        , ClientID _
                        , LocationID _
                        , OfficeID _
                        , OfficeID_ServiceLineID _
                        , DateFrom _
                        , DateTo _
                        , IsComplete _
                        , IsTeamMemberActive)
        newCache.ProcName = "usp_GetProjectEfficiency_List"
        newCache.RootName = "ProjectEfficiency_List"
        newCache.RootDisplayName = "ProjectEfficiency_List"
        Dim ErrorMessage As String = Nothing

        ' Stamped on every call, cache hits included.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' Cycles through the collection once: each entry is taken and put back only if it has
            ' not yet expired, so expired entries drop out. The loop bound is read once at the
            ' start, so entries added meanwhile are not visited in this pass.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Entries expiring latest are tried first, so they win when several qualify.
            For Each item In From i In CacheItemList Order By i.ExpiryDateTime Descending

                ' A truncated table lacks the rows beyond MaxRows, so it cannot be filtered down
                ' for a different request. It is reused only when all twelve arguments match, and
                ' otherwise it is skipped without the broader test below.
                If item.IsMaxRows Then

                    If Not GeneralHelpers.ExactMatch(item.IsNotComplete, IsNotComplete) OrElse Not GeneralHelpers.ExactMatch(item.ProjectID, ProjectID) OrElse Not GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) OrElse Not GeneralHelpers.ExactMatch(item.TeamRoleID, TeamRoleID) OrElse Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) OrElse Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) OrElse Not GeneralHelpers.ExactMatch(item.OfficeID, OfficeID) OrElse Not GeneralHelpers.ExactMatch(item.OfficeID_ServiceLineID, OfficeID_ServiceLineID) OrElse Not GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) OrElse Not GeneralHelpers.ExactMatch(item.DateTo, DateTo) OrElse Not GeneralHelpers.ExactMatch(item.IsComplete, IsComplete) OrElse Not GeneralHelpers.ExactMatch(item.IsTeamMemberActive, IsTeamMemberActive) Then
                        Continue For
                    End If
                    newCache = item
                    Exit For

                End If

                ' A complete table can serve any request it covers, because a False flag or an
                ' empty id in the entry accepts any request value. For example, an entry fetched
                ' with ProjectID Nothing serves a request for ProjectID 5, which ApplyLinq then
                ' narrows. DateFrom and DateTo must match, since ApplyLinq does not filter on
                ' dates.
                If (item.IsNotComplete = False OrElse item.IsNotComplete = IsNotComplete) AndAlso (Not item.ProjectID.HasValue OrElse GeneralHelpers.ExactMatch(item.ProjectID, ProjectID)) AndAlso (Not item.TeamMemberUID.HasValue OrElse GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID)) AndAlso (Not item.TeamRoleID.HasValue OrElse GeneralHelpers.ExactMatch(item.TeamRoleID, TeamRoleID)) AndAlso (Not item.ClientID.HasValue OrElse GeneralHelpers.ExactMatch(item.ClientID, ClientID)) AndAlso (Not item.LocationID.HasValue OrElse GeneralHelpers.ExactMatch(item.LocationID, LocationID)) AndAlso (Not item.OfficeID.HasValue OrElse GeneralHelpers.ExactMatch(item.OfficeID, OfficeID)) AndAlso (Not item.OfficeID_ServiceLineID.HasValue OrElse GeneralHelpers.ExactMatch(item.OfficeID_ServiceLineID, OfficeID_ServiceLineID)) AndAlso GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso (item.IsComplete = False OrElse item.IsComplete = IsComplete) AndAlso (item.IsTeamMemberActive = False OrElse item.IsTeamMemberActive = IsTeamMemberActive) Then
                    newCache = item
                    Exit For
                End If

            Next

            ' Check if cache item does not exist
            If newCache.MasterData Is Nothing Then

                ' Cache miss; the tick count becomes the id that CacheExists looks up.
                newCache.CacheItemID = DateTime.Now.Ticks
                ' Timeout, lifetime and row cap are read per procedure from the data layer
                ' settings.
                newCache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectEfficiency_List)
                newCache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectEfficiency_List)
                newCache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectEfficiency_List)

                Dim dalConn As New Connection

                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim callID As Long = DateTime.Now.Ticks

                newCache.Parameters = newCache.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is raised as an exception so that it reaches the generic catch
                    ' and Finalise like any other failure.
                    If Not dalConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dalConn.ConnectionError)

                    Dim cmd As New SqlCommand With {.Connection = dalConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newCache.QueryTimeout, .CommandText = newCache.ProcName}

                    cmd.Parameters.AddRange(newCache.SQLParameters.ToArray)

                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim count As Integer = dt.Rows.Count

                    ' Example: with MaxRows 1000 and 1500 rows returned, the first 1000 rows are
                    ' kept and the entry is marked truncated, which limits its reuse in the lookup
                    ' above.
                    If count > newCache.MaxRows Then
                        newCache.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(newCache.MaxRows).CopyToDataTable
                    End If

                    ' Store results set in a new cache object
                    newCache.MasterData = dt
                    ' Added only after a successful fill, so a failed call leaves nothing cached.
                    CacheItemList.Add(newCache)

                    newCache.Finalise(ErrorMessage, callID, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException

                    ' SQL errors go to Finalise in their own argument slot, apart from other
                    ' exceptions; ErrorMessage is still Nothing at this point.
                    newCache.Finalise(ErrorMessage, callID, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    newCache.Finalise(ErrorMessage, callID, Nothing, ex, Nothing, False)

                Finally

                    ' Runs on success and failure alike, so the connection is released before the
                    ' result is checked.
                    If Not dalConn Is Nothing Then
                        dalConn.CloseConn()
                    End If

                    dalConn.Dispose()
                    da.Dispose()

                End Try

                ' A failed call returns the unfiltered item at once, skipping the max-rows handler
                ' and ApplyLinq.
                If Not newCache.Success Then
                    Return newCache
                End If

            End If

            ' Raised for truncated entries both on a fresh fetch and on a cache hit.
            If newCache.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(newCache)
            End If

            ' Dates are not passed because the lookup already required them to match exactly.
            Return newCache.ApplyLinq(IsNotComplete, ProjectID, TeamMemberUID, TeamRoleID, ClientID, LocationID, OfficeID, OfficeID_ServiceLineID, IsComplete, IsTeamMemberActive)

        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
