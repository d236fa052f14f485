' Caches the results of the usp_GetProject_SimpleList stored procedure and answers filtered
' requests from them. Get first removes expired entries from the shared collection, then looks for
' a cached entry whose filters cover the request, and queries the database only when none is
' found. A fetched table is cut to the configured maximum row count and stored. ApplyLinq then
' narrows a copy of the cached rows to the caller's filters. The hourglass is shown before the
' query and hidden in the outer Finally, so it is hidden on every exit from Get.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Enumerations
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.Project_SimpleList
Public Class API


#Region " internal Properties "

    ''' <summary>
    ''' Holds the cache entries shared by every call on this instance; BlockingCollection lets
    ''' concurrent callers take and add items safely.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Project_SimpleList"

#End Region

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ' constructor
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region " Public Properties "

    'check if a a particular cacheitem exists in the cache by cache id
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' Returns True only when exactly one entry has this id, so two entries with the same
            ' id give False; ids are the clock ticks set at load time.
            Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count() = 1
        End Get
    End Property

#End Region

    ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------------
#Region " Public Function - Get "

    ''' <summary>
    ''' Omitted Boolean arguments arrive as False, which ApplyLinq treats as no filter on that
    ''' column; omitted Integer? arguments stay Nothing and also mean no filter.
    ''' </summary>
    Public Function [Get](Optional ProjectID As Integer? = Nothing, Optional ClientID As Integer? = Nothing, Optional HasNoParentProject As Boolean = Nothing, Optional IsActive As Boolean = Nothing) As CacheItem

        ' buid a "new-style" CacheItem
        Dim cacheItemN As New CacheItem(ProjectID, ClientID, HasNoParentProject, IsActive)

        cacheItemN.ProcName = "usp_GetProject_SimpleList"
        cacheItemN.RootName = "Project_SimpleList"
        cacheItemN.RootDisplayName = "Project_SimpleList"

        ' Stays Nothing here because this silo does no user lookup; it is only passed through to
        ' Finalise.
        Dim DSU As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try


            ' ----------------------------------------
            ' Delete Expired cache items

            For n = 1 To Me.CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Each pass takes one item and re-adds it only if it has not expired; the loop
                ' runs for the count at the start, so each item present then is checked once.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' -----------------------------------
            ' Check if suitable cache exists
            For Each cItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                ' A truncated entry may be missing rows, so it can serve only a request with
                ' identical parameters; entries are searched newest expiry first.
                If cItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(cItem.ProjectID, ProjectID) Then Continue For
                    If Not GeneralHelpers.ExactMatch(cItem.ClientID, ClientID) Then Continue For
                    If Not GeneralHelpers.ExactMatch(cItem.HasNoParentProject, HasNoParentProject) Then Continue For
                    If Not GeneralHelpers.ExactMatch(cItem.IsActive, IsActive) Then Continue For
                    cacheItemN = cItem
                    Exit For
                Else
                    ' A complete entry can serve narrower requests: an entry loaded with ProjectID
                    ' Nothing and ClientID 5 serves ProjectID 12 with ClientID 5, and ApplyLinq
                    ' then keeps only project 12; a False flag on the entry means that column was
                    ' not filtered.
                    If cItem.ProjectID Is Nothing OrElse GeneralHelpers.ExactMatch(cItem.ProjectID, ProjectID) Then
                        If cItem.ClientID Is Nothing OrElse GeneralHelpers.ExactMatch(cItem.ClientID, ClientID) Then
                            If Not cItem.HasNoParentProject OrElse cItem.HasNoParentProject = HasNoParentProject Then
                                If Not cItem.IsActive OrElse cItem.IsActive = IsActive Then
                                    cacheItemN = cItem
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If

            Next

            ' ---------------------------------------------------------
            ' get data and insert into a new CacheItem

            If cacheItemN.MasterData Is Nothing Then

                ' The current tick count becomes the entry's id, which CacheExists looks up.
                cacheItemN.CacheItemID = DateTime.Now.Ticks

                ' Timeout, expiry minutes and row limit are all configured per stored procedure.
                cacheItemN.QueryTimeout = DataLayer.GetQueryTimeout(DALProc.usp_GetProject_SimpleList)
                cacheItemN.CacheExpiryMins = DataLayer.GetCacheExpiryMins(DALProc.usp_GetProject_SimpleList)
                cacheItemN.MaxRows = DataLayer.GetMaxRows(DALProc.usp_GetProject_SimpleList)

                Dim connect As New Connection
                Dim sqlCmd As SqlCommand
                Dim dataAdapter As New SqlDataAdapter
                Dim DT As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks

                ' SQLParameters builds a new list on each read, so the list stored here and the
                ' one added to the command at 118 are separate lists.
                cacheItemN.Parameters = cacheItemN.SQLParameters

                Try

                    ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception, so it reaches the general Catch and
                    ' Finalise.
                    If Not connect.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connect.ConnectionError)

                    sqlCmd = New SqlCommand With {.Connection = connect.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItemN.QueryTimeout, .CommandText = cacheItemN.ProcName}
                    sqlCmd.Parameters.AddRange(cacheItemN.SQLParameters.ToArray)
                    dataAdapter.SelectCommand = sqlCmd

                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill loads the rows; EndLoadData restores them.
                    DT.BeginLoadData()
                    dataAdapter.Fill(DT)
                    DT.EndLoadData()

                    Dim rowCount As Integer = DT.Rows.Count
                    ' With MaxRows 500 and 620 rows returned, the entry is marked truncated and
                    ' keeps the first 500. If MaxRows is Nothing, the comparison gives Nothing,
                    ' which If treats as False.
                    If rowCount > cacheItemN.MaxRows Then
                        cacheItemN.IsMaxRows = True
                        DT = DT.AsEnumerable().Take(cacheItemN.MaxRows.Value).CopyToDataTable()
                    End If
                    ' The entry is added to the cache only after a successful fill, so a failed
                    ' query is not cached.
                    cacheItemN.MasterData = DT

                    ' add new cachitem into cacheitemlist / finalise (log the call) / 
                    Me.CacheItemList.Add(cacheItemN)

                    ' Finalise receives the start ticks and whichever error occurred (none, the
                    ' SqlException or the general exception); Success is checked at 152.
                    cacheItemN.Finalise(DSU, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException

                    cacheItemN.Finalise(DSU, startTicks, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    cacheItemN.Finalise(DSU, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Runs on success and on failure, so the connection and adapter are released
                    ' either way.
                    If connect IsNot Nothing Then connect.CloseConn()
                    connect.Dispose()
                    dataAdapter.Dispose()

                End Try

                ' A failed fetch returns the unfiltered item carrying its error state instead of
                ' calling ApplyLinq.
                If Not cacheItemN.Success Then Return cacheItemN

            End If

            ' Lets the application react when a result was cut at the row limit.
            If cacheItemN.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemN)

            ' Returns a new item with its own table, so callers never receive the cached
            ' MasterData itself.
            Return cacheItemN.ApplyLinq(ProjectID, ClientID, HasNoParentProject, IsActive)

        Finally
            ' remove hour glass
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region
End Class
End Namespace
