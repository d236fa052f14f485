' Provides cached reads and save and delete calls for project price rows, all through stored
' procedures. Get first drops expired cache entries, then looks for a cached table that can answer
' the requested filters, and only when none fits does it run the query and cache the result;
' ApplyLinq then narrows whichever table was chosen. Save and Delete each run one procedure,
' record the outcome through Finalise on a ProcResult, and then clear this cache and several
' related ones through CacheExpiry, so later Gets reload. Get, Save and Delete each stamp
' RENNONOR.LastActivityDateTime and hide the hourglass in an outer Finally.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ProjectPrice

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Holds cached results shared by calls on this instance; it is Friend so CacheExpiry can clear
    ''' it from outside.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProjectPrice"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one entry has this id; no match or duplicate ids both give
            ' False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' A filter left as Nothing is passed on as null, and HasPrice defaults to False. The returned
    ''' CacheItem is either a cached table or a freshly loaded one, narrowed to these filters.
    ''' </summary>
    Public Function [Get](Optional ByVal CalendarYear As Integer? = Nothing,
                                Optional ByVal CurrencyID As Integer? = Nothing,
                                Optional ByVal ProjectComplexityID As Integer? = Nothing,
                                Optional ByVal ProjectTypeID As Integer? = Nothing,
                                Optional ByVal HasPrice As Boolean = False) As CacheItem

        ' This fresh entry is kept only if no cached entry matches. Its MasterData stays Nothing,
        ' which is what triggers the database load below.
        Dim cacheEntry = New CacheItem(CalendarYear, CurrencyID, ProjectComplexityID, ProjectTypeID, HasPrice) With {.ProcName = "usp_GetProjectPrice", .RootName = "ProjectPrice", .RootDisplayName = "ProjectPrice"}
        Dim oldCacheItemList As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' Each item is taken once, because the count is fixed when the loop starts. Unexpired
            ' items are added back and expired ones are dropped.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next
            'Find most recent cache item to "filter".
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                ' A truncated table may lack rows the request needs, so it can serve only a
                ' request whose five filters exactly match its own.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.CalendarYear, CalendarYear) AndAlso GeneralHelpers.ExactMatch(item.CurrencyID, CurrencyID) AndAlso GeneralHelpers.ExactMatch(item.ProjectComplexityID, ProjectComplexityID) AndAlso GeneralHelpers.ExactMatch(item.ProjectTypeID, ProjectTypeID) AndAlso GeneralHelpers.ExactMatch(item.HasPrice, HasPrice) Then
                        cacheEntry = item
                        Exit For
                    End If
                Else
                    ' A complete table can serve a narrower request. A field it was loaded without
                    ' (Nothing, or HasPrice False) accepts any requested value. For example, an
                    ' entry loaded with CurrencyID 1 and no ProjectTypeID can serve CurrencyID 1
                    ' with ProjectTypeID 3, and ApplyLinq later removes the other types.
                    If (Not item.CalendarYear.HasValue OrElse GeneralHelpers.ExactMatch(item.CalendarYear, CalendarYear)) AndAlso (Not item.CurrencyID.HasValue OrElse GeneralHelpers.ExactMatch(item.CurrencyID, CurrencyID)) AndAlso (Not item.ProjectComplexityID.HasValue OrElse GeneralHelpers.ExactMatch(item.ProjectComplexityID, ProjectComplexityID)) AndAlso (Not item.ProjectTypeID.HasValue OrElse GeneralHelpers.ExactMatch(item.ProjectTypeID, ProjectTypeID)) AndAlso (Not item.HasPrice OrElse item.HasPrice = HasPrice) Then
                        cacheEntry = item
                        Exit For
                    End If
                End If

            Next item
            ' Entries are added to the list only after MasterData is set, so Nothing here means no
            ' cached entry matched.
            If cacheEntry.MasterData Is Nothing Then
                ' The tick count becomes the id that CacheExists looks for.
                cacheEntry.CacheItemID = DateTime.Now.Ticks

                ' Timeout, expiry and row limit are all read per procedure from the data layer
                ' settings.
                cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProjectPrice)

                cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProjectPrice)

                cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProjectPrice)

                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim logID As Long = DateTime.Now.Ticks

                cacheEntry.Parameters = cacheEntry.SQLParameters
                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception, so it reaches the same Finalise path as
                    ' query errors.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheEntry.QueryTimeout, .CommandText = cacheEntry.ProcName}

                    cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)

                    da.SelectCommand = cmd

                    ' Load mode suspends notifications and constraint checks while Fill adds rows,
                    ' and they resume at EndLoadData.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' For example, with MaxRows 500 and 750 rows returned, the first 500 are kept
                    ' and the entry is flagged. The flag makes later lookups require an exact
                    ' match and fires the max-rows handler.
                    If dt.Rows.Count > cacheEntry.MaxRows Then
                        cacheEntry.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(cacheEntry.MaxRows).CopyToDataTable
                    End If

                    cacheEntry.MasterData = dt

                    ' Only a successful fill reaches this line, so failed loads are never cached.
                    CacheItemList.Add(cacheEntry)

                    ' Finalise gets the caught exception, if any. Success, checked after the Try,
                    ' then decides whether the filter step runs.
                    cacheEntry.Finalise(oldCacheItemList, logID)

                Catch sqlex3 As SqlException
                    cacheEntry.Finalise(oldCacheItemList, logID, sqlex:=sqlex3)
                Catch ex3 As Exception
                    cacheEntry.Finalise(oldCacheItemList, logID, ex:=ex3)
                Finally
                    ' Runs whether the query succeeded or failed, so the connection and adapter
                    ' are released either way.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' On failure the unfiltered entry is returned as-is, and it is not in the cache.
                If Not cacheEntry.Success Then Return cacheEntry

            End If

            ' Fires for truncated tables whether they were just loaded or taken from the cache.
            If cacheEntry.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)

            ' The matched entry may cover more than was asked for, so it is narrowed here to the
            ' requested filters.
            Return cacheEntry.ApplyLinq(CalendarYear, CurrencyID, ProjectComplexityID, ProjectTypeID, HasPrice)

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Nothing values are passed to the procedure as supplied. The result carries the
    ''' ProjectPriceID that the procedure hands back.
    ''' </summary>
    Public Function [Save]( _
                    ByVal CalendarYear As Integer?,
                ByVal CurrencyID As Integer?,
                ByVal ProjectComplexityID As Integer?,
                    ByVal ProjectPriceID As Integer?,
                    ByVal ProjectTypeID As Integer?,
                    ByVal StandardPrice As Decimal? _
                      ) As ProcResult

        Dim parameters As New List(Of SqlParameter)

        Dim oldCacheItemList As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try

            parameters.Add(ParameterHelper.CreateParameter("CalendarYear", SqlDbType.Int, ParameterDirection.Input, CalendarYear))
            parameters.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            parameters.Add(ParameterHelper.CreateParameter("ProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, ProjectComplexityID))
            ' InputOutput lets the procedure write back the row id, which is read after execution.
            parameters.Add(ParameterHelper.CreateParameter("ProjectPriceID", SqlDbType.Int, ParameterDirection.InputOutput, ProjectPriceID))
            parameters.Add(ParameterHelper.CreateParameter("ProjectTypeID", SqlDbType.Int, ParameterDirection.Input, ProjectTypeID))
            parameters.Add(ParameterHelper.CreateParameter("StandardPrice", SqlDbType.Decimal, ParameterDirection.Input, StandardPrice))

            Dim result As New ProcResult With {.ProcName = "usp_SaveProjectPrice", .RootName = "ProjectPrice", .Parameters = parameters, .ProcType = ProcType.SAVE}

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection
            Dim cmd As SqlCommand
            Dim logID As Long = Date.Now.Ticks

            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProjectPrice), .CommandText = result.ProcName}

                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()

                ' A missing id is treated as a failure and handled by the general catch below.
                If cmd.Parameters("@ProjectPriceID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ProjectPriceID")

                result.ReturnValue = CType(cmd.Parameters("@ProjectPriceID").Value, Integer?)

                result.Finalise(oldCacheItemList, logID)

            Catch sqlex3 As SqlException
                result.Finalise(oldCacheItemList, logID, sqlex:=sqlex3)
            Catch ex3 As Exception
                result.Finalise(oldCacheItemList, logID, ex:=ex3)
            Finally
                ' Expiry runs in Finally, so caches are cleared even when the save failed.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Runs the delete procedure for one id. Errors are reported through the returned ProcResult
    ''' instead of being thrown.
    ''' </summary>
    Public Function Delete( _
                                ByVal ProjectPriceID As Integer?
                                      ) As ProcResult

        Dim parameters As New List(Of SqlParameter)

        Dim oldCacheItemList As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try

            parameters.Add(ParameterHelper.CreateParameter("ProjectPriceID", SqlDbType.Int, ParameterDirection.Input, ProjectPriceID))

            Dim result As New ProcResult With {.ProcName = "usp_DeleteProjectPrice", .RootName = "ProjectPrice", .Parameters = parameters, .ProcType = ProcType.DELETE}

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection
            Dim cmd As SqlCommand
            Dim logID As Long = Date.Now.Ticks

            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProjectPrice), .CommandText = result.ProcName}

                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()

                result.Finalise(oldCacheItemList, logID)

            Catch sqlex2 As SqlException
                result.Finalise(oldCacheItemList, logID, sqlex:=sqlex2)
            Catch ex2 As Exception
                result.Finalise(oldCacheItemList, logID, ex:=ex2)
            Finally
                ' As in Save, related caches are cleared whether or not the delete succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

''' <summary>
''' Both methods clear the same seven caches. These include the instance exposed as
''' RENNONOR.DataLayer.ProjectPrice, along with the client price and engagement letter caches.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProjectPrice.CacheItemList.Clear()

    End Sub


    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProjectPrice.CacheItemList.Clear()

    End Sub

End Class

End Namespace
