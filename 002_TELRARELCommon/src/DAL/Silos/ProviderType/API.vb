' Caches the results of the usp_GetProviderType stored procedure and answers filtered requests
' from them. Get enforces row security before any cache or database work. When a WebUID is given,
' it resolves the user's composite name through the DBUser_DALSecurity silo, and that name is used
' only when logging through Finalise. The rest follows the common silo flow: expired entries are
' purged, a covering entry is reused, and otherwise the database is queried and the result is
' truncated and cached. ApplyLinq filters only by ProviderTypeID, so the cached rows are shared
' across users.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Enumerations
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.ProviderType
Public Class API


#Region " internal Properties "

    ''' <summary>
    ''' Holds the cache entries shared by every call on this instance; BlockingCollection lets
    ''' concurrent callers take and add items safely.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ProviderType"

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
            ' id give False.
            Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count() = 1
        End Get
    End Property

#End Region

    ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------------
#Region " Public Function - Get "

    ''' <summary>
    ''' WebUID is used only for the security check and the user lookup; it plays no part in matching
    ''' cache entries or filtering rows.
    ''' </summary>
    Public Function [Get](Optional ProviderTypeID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        ' buid a "new-style" CacheItem
        Dim cacheItemN As New CacheItem(ProviderTypeID)

        cacheItemN.ProcName = "usp_GetProviderType"
        cacheItemN.RootName = "ProviderType"
        cacheItemN.RootDisplayName = "ProviderType"

        Dim DSU As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try


            ' ----------------------------------------------------
            ' user security

            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' With row security on and no WebUID, the item is finalised with its last flag set
                ' and returned without touching the cache or the database.
                cacheItemN.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cacheItemN
            End If

            ' ------------------------------------------------------------------------------------------------
            ' get and set the DSU

            Dim cachedUser As Framework.CacheItem

            If WebUID.HasValue Then

                ' The user lookup goes through another silo; if it fails, that silo's error
                ' message is passed on and the request stops.
                cachedUser = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not cachedUser.Success Then
                    cacheItemN.Finalise(DSU, Nothing, cachedUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return cacheItemN
                End If

                ' Row 0 is read without a count check, so a successful lookup is expected to
                ' return at least one row.
                DSU = cachedUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

            End If


            ' -----------------------------------------------------------------------------------------------------------
            ' stale caches

            ' Delete Expired cache items
            For n = 1 To Me.CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Each pass takes one item and re-adds it only if it has not expired, checking
                ' each item present at the start once.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' ----------------------------------------------------
            ' Check if suitable cache exists. 

            For Each cItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                ' A truncated entry may be missing rows, so only an identical ProviderTypeID may
                ' reuse it; the newest expiry is tried first.
                If cItem.IsMaxRows Then                                             ' Hit the maxrows limit so need exact match
                    If Not GeneralHelpers.ExactMatch(cItem.ProviderTypeID, ProviderTypeID) Then Continue For
                    cacheItemN = cItem
                    Exit For
                Else                                                                ' Didnt hit the maxrows limit
                    ' A complete entry loaded with ProviderTypeID Nothing holds every type, so it
                    ' can serve a request for any single id, such as 3.
                    If cItem.ProviderTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(cItem.ProviderTypeID, ProviderTypeID) Then
                        cacheItemN = cItem
                        Exit For
                    End If
                End If

            Next

            ' ----------------------------------------------------
            ' Get Data

            If cacheItemN.MasterData Is Nothing Then

                ' The current tick count becomes the entry's id.
                cacheItemN.CacheItemID = DateTime.Now.Ticks

                cacheItemN.QueryTimeout = DataLayer.GetQueryTimeout(DALProc.usp_GetProviderType)
                cacheItemN.CacheExpiryMins = DataLayer.GetCacheExpiryMins(DALProc.usp_GetProviderType)
                cacheItemN.MaxRows = DataLayer.GetMaxRows(DALProc.usp_GetProviderType)

                Dim connect As New Connection
                Dim sqlCmd As SqlCommand
                Dim dataAdapter As New SqlDataAdapter
                Dim DT As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks

                ' SQLParameters is read again for the command at 461, so the stored list and the
                ' command's list are separate.
                cacheItemN.Parameters = cacheItemN.SQLParameters

                Try

                    ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception handled by the general Catch.
                    If Not connect.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connect.ConnectionError)

                    sqlCmd = New SqlCommand With {.Connection = connect.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItemN.QueryTimeout, .CommandText = cacheItemN.ProcName}
                    sqlCmd.Parameters.AddRange(cacheItemN.SQLParameters.ToArray)
                    dataAdapter.SelectCommand = sqlCmd

                    DT.BeginLoadData()
                    dataAdapter.Fill(DT)
                    DT.EndLoadData()

                    Dim rowCount As Integer = DT.Rows.Count
                    ' With MaxRows 200 and 250 rows returned, the first 200 are kept and the entry
                    ' is marked truncated; a MaxRows of Nothing makes the test False.
                    If rowCount > cacheItemN.MaxRows Then
                        cacheItemN.IsMaxRows = True
                        DT = DT.AsEnumerable().Take(cacheItemN.MaxRows.Value).CopyToDataTable()
                    End If
                    ' Only a successful fill reaches the cache add below.
                    cacheItemN.MasterData = DT

                    ' add new cachitem into cacheitemlist / finalise (log the call) / 
                    Me.CacheItemList.Add(cacheItemN)

                    ' DSU carries the resolved user name into Finalise, or Nothing when no WebUID
                    ' was given.
                    cacheItemN.Finalise(DSU, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException

                    cacheItemN.Finalise(DSU, startTicks, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    cacheItemN.Finalise(DSU, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Releases the connection and adapter after both success and failure.
                    If connect IsNot Nothing Then connect.CloseConn()
                    connect.Dispose()
                    dataAdapter.Dispose()

                End Try

                ' A failed fetch is returned unfiltered with its error state.
                If Not cacheItemN.Success Then Return cacheItemN

            End If

            If cacheItemN.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemN)

            ' Returns a new item with its own table rather than the cached entry.
            Return cacheItemN.ApplyLinq(ProviderTypeID)

        Finally
            ' remove hour glass
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
