' Returns client price rows filtered by up to seven optional criteria, serving them from an
' in-memory cache where possible and from usp_GetClientPrice_List otherwise. Each call drops
' expired entries, looks for a cached set that can answer the request, loads and stores a new one
' only if none is found, then narrows the chosen set through ApplyLinq. Entries cut short by the
' row limit are reused only for identical filters, while complete entries also serve narrower
' requests. The ClientPrice save, delete and insert expiries empty
' RENNONOR.DataLayer.ClientPrice_List.CacheItemList wholesale.
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.ClientPrice_List
Public Class API
#Region "CONSTR"
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "CACHE ITEM LIST"
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientPrice_List"

#Region "Check if cache exists by CacheItemID"
    ''' <summary>
    ''' True only when exactly one entry has this CacheItemID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#End Region

#Region "GET RECORD LIST PROC"
    ''' <summary>
    ''' HasPrice is a plain Boolean, so omitting it means False; the lookup treats a cached False as
    ''' covering either value.
    ''' </summary>
    Public Function [Get](
                Optional CalendarYear? As Integer = Nothing,
                Optional ClientID? As Integer = Nothing,
                Optional HasPrice As Boolean = Nothing,
                Optional OfficeID? As Integer = Nothing,
                Optional ProjectTypeID? As Integer = Nothing,
                Optional TaxContactUID? As Integer = Nothing,
                Optional EngagementLetterID? As Integer = Nothing
               ) As Silos.ClientPrice_List.CacheItem

        Dim CacheItem As New Silos.ClientPrice_List.CacheItem(CalendarYear, ClientID, HasPrice, OfficeID, ProjectTypeID, TaxContactUID, EngagementLetterID) With {.ProcName = "usp_GetClientPrice_List", .RootName = "ClientPrice_List", .RootDisplayName = "ClientPrice_List"}
        Dim errorMessage As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
#Region "Remove Expired CacheItems"

            ' Count is read once, and the default queue order puts survivors back at the end, so
            ' each starting entry is taken once in turn and re-added only if it has not expired.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

#End Region

#Region "Find relevant Cache Item"

            ' Latest expiry first, so that entry wins when several could answer.
            For Each Cache_Item In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A truncated entry holds only part of its result, so it may answer only the same
                ' seven filter values it was loaded with.
                If Cache_Item.IsMaxRows Then
                    ' *** MaxRows ***
                    If Not GeneralHelpers.ExactMatch(Cache_Item.CalendarYear, CalendarYear) OrElse
                    Not GeneralHelpers.ExactMatch(Cache_Item.ClientID, ClientID) OrElse
                    Not GeneralHelpers.ExactMatch(Cache_Item.HasPrice, HasPrice) OrElse
                    Not GeneralHelpers.ExactMatch(Cache_Item.OfficeID, OfficeID) OrElse
                    Not GeneralHelpers.ExactMatch(Cache_Item.ProjectTypeID, ProjectTypeID) OrElse
                    Not GeneralHelpers.ExactMatch(Cache_Item.TaxContactUID, TaxContactUID) OrElse
                    Not GeneralHelpers.ExactMatch(Cache_Item.EngagementLetterID, EngagementLetterID) Then
                        Continue For
                    Else
                        ' Exact Match Found
                        CacheItem = Cache_Item
                        Exit For
                    End If
                Else
                    ' All
                    If Cache_Item.CalendarYear Is Nothing OrElse GeneralHelpers.ExactMatch(Cache_Item.CalendarYear, CalendarYear) Then
                        If Cache_Item.ClientID Is Nothing OrElse GeneralHelpers.ExactMatch(Cache_Item.ClientID, ClientID) Then
                            ' A cached False means the entry was not restricted by price, so it
                            ' matches either requested value; a cached True matches only True.
                            If Cache_Item.HasPrice = False OrElse Cache_Item.HasPrice = HasPrice Then
                                If Cache_Item.OfficeID Is Nothing OrElse GeneralHelpers.ExactMatch(Cache_Item.OfficeID, OfficeID) Then
                                    If Cache_Item.ProjectTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(Cache_Item.ProjectTypeID, ProjectTypeID) Then
                                        If Cache_Item.TaxContactUID Is Nothing OrElse GeneralHelpers.ExactMatch(Cache_Item.TaxContactUID, TaxContactUID) Then
                                            If Cache_Item.EngagementLetterID Is Nothing OrElse GeneralHelpers.ExactMatch(Cache_Item.EngagementLetterID, EngagementLetterID) Then
                                                ' Exact Match Found
                                                CacheItem = Cache_Item
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
#End Region

#Region "IF CacheItem.MasterData Is Nothing Then LOAD DATA FROM DB"
            ' Still Nothing means the loop kept the fresh item, so the database must be queried.
            If CacheItem.MasterData Is Nothing Then
                ' Need to hit the DB
                CacheItem.CacheItemID = DateTime.Now.Ticks
                CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPrice_List)
                CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPrice_List)  
                ' Timeout, expiry and row limit all come from per-procedure configuration.
                CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPrice_List)

#Region "Open Connection"
                Dim connection As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim interval As Long = DateTime.Now.Ticks
                CacheItem.Parameters = CacheItem.SQLParameters
                Try
                    ' Shown only when the database is hit, but hidden in the outer Finally on
                    ' every call.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' Open Database connection
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If
                    ' Create Command
                    cmd = New SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CacheItem.QueryTimeout, .CommandText = CacheItem.ProcName}
                    cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    ' Execute Command and Process Dataset from Database into cache along with column datatypes and values available
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Example: with MaxRows 500 and 750 rows returned, the first 500 are kept and
                    ' the entry is flagged, which limits its reuse to exact matches.
                    If dt.Rows.Count > CacheItem.MaxRows Then
                        CacheItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable
                    End If
                    CacheItem.MasterData = dt
                    ' Added only after a successful fill; an exception skips this, so a failed
                    ' load is never cached.
                    CacheItemList.Add(CacheItem)
                    CacheItem.Finalise(errorMessage, interval, Nothing, Nothing, Nothing, False)
                Catch sqlex As SqlClient.SqlException
                    CacheItem.Finalise(errorMessage, interval, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    CacheItem.Finalise(errorMessage, interval, Nothing, ex, Nothing, False)
                Finally
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose
                    da.Dispose
                End Try
#End Region

                ' A failed load is returned as is, without ApplyLinq or the max-rows handler.
                If CacheItem.Success = False Then
                    Return CacheItem
                End If

            End If
#End Region

#Region "Return cached data"
            ' Lets the host react to a truncated result, whether freshly loaded or taken from
            ' cache.
            If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
#End Region

            ' Needed because a reused complete entry may hold more rows than were asked for.
            Return CacheItem.ApplyLinq(CalendarYear, ClientID, HasPrice, OfficeID, ProjectTypeID, TaxContactUID, EngagementLetterID)

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

End Class

End Namespace
