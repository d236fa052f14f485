' Serves two tables, Fragment and FTCPaymentType, each through an API class that keeps its own
' in-memory cache of stored procedure results. Get first drops expired items. It then reuses the
' newest cached item that either holds the same ID or was loaded without an ID filter. On a miss
' it runs the stored procedure, cuts the rows to the configured maximum and adds the result to the
' cache. A successful call returns through the cache item's ApplyLinq, so callers get a filtered
' copy rather than the cached table itself, and the RENNONOR hooks show and hide a busy indicator
' around the work.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Exceptions
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel
Namespace DAL.Silos.Fragment
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' True only when exactly one cached item carries the ID; because IDs come from Date.Now.Ticks,
    ''' two items created in the same tick would make this False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' The cache list belongs to this instance, so separate API objects never share cached results.
    ''' </summary>
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "Fragment"
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal FragmentID As Integer? = Nothing) As CacheItem
        Dim c As New CacheItem(FragmentID)
        Dim da As SqlDataAdapter
        Dim dt As DataTable
        Dim cn As Connection
        Dim innerID As Long
        Dim dc As SqlCommand
        Dim recCnt As Integer
        c.ProcName = "usp_GetFragment"
        c.RootName = "Fragment"
        c.RootDisplayName = "Fragment"
        Dim authUserName As String = Nothing

        ' Stamped on every call, cache hits included.
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            'housekeep any expired items
            For n = 1 To CacheItemList.Count
                ' The loop bound is read once, so each item present at the start is taken once and
                ' put back only if its expiry is still ahead; an item expiring exactly now is
                ' dropped.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            ' Latest expiry comes first, so the most recently loaded match wins. A truncated item
            ' is reused only for the same ID because its rows may be incomplete for other filters.
            ' A complete item loaded with no ID covers any request, since ApplyLinq narrows it
            ' later; for example, a full load reused for FragmentID 5 returns only rows whose
            ' FRAGMENTID is 5.
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i As CacheItem) i.ExpiryDateTime)
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.FragmentID, FragmentID) Then
                        'special handling if this is a previous MaxRows call
                        c = item
                        Exit For
                    End If
                Else
                    If Not item.FragmentID.HasValue OrElse GeneralHelpers.ExactMatch(item.FragmentID, FragmentID) Then
                        c = item
                        Exit For
                    End If
                End If
            Next
            ' Still Nothing only when the loop chose nothing and c is the fresh item built above.
            If c.MasterData Is Nothing Then
                'not yet cached
                c.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry and row limit are looked up for this stored procedure.
                c.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetFragment)
                c.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetFragment)
                c.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetFragment)
                cn = New Connection
                da = New SqlDataAdapter
                dt = New DataTable
                ' A separate tick value handed to Finalise together with the outcome.
                innerID = Date.Now.Ticks
                c.Parameters = c.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If
                    dc = New SqlCommand With {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = c.QueryTimeout,
                        .CommandText = c.ProcName
                        }
                    dc.Parameters.AddRange(c.SQLParameters.ToArray)
                    da.SelectCommand = dc
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    recCnt = dt.Rows.Count
                    ' With MaxRows 1000 and 1500 returned rows, only the first 1000 are kept and
                    ' the item is flagged. If MaxRows has no value, the comparison yields Nothing,
                    ' which If treats as False, so no rows are cut.
                    If recCnt > c.MaxRows Then
                        c.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(c.MaxRows.Value).CopyToDataTable
                    End If
                    c.MasterData = dt
                    ' The item enters the cache only if the load got this far; an exception
                    ' earlier leaves the cache unchanged and goes to the matching Finalise branch.
                    CacheItemList.Add(c)
                    c.Finalise(authUserName, innerID, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    c.Finalise(authUserName, innerID, Nothing, Nothing, sqlEx, False)
                Catch otherEx As Exception
                    c.Finalise(authUserName, innerID, Nothing, otherEx, Nothing, False)
                Finally
                    If cn IsNot Nothing Then
                        cn.CloseConn()
                    End If
                    cn.Dispose()
                    da.Dispose()
                End Try
                ' A failed load returns the unfiltered item at once, skipping ApplyLinq and the
                ' max-rows hook.
                If Not c.Success Then
                    Return c
                End If
            End If
            ' Runs for cache hits as well, so every request answered from truncated data raises
            ' the hook.
            If c.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(c)
            End If

            'apply the linq param filters
            Return c.ApplyLinq(FragmentID)
        Finally
            ' Runs on every exit, including early returns and cache hits where the show hook was
            ' never called.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
Namespace DAL.Silos.FTCPaymentType
''' <summary>
''' Same caching scheme as the Fragment API, keyed on FTCPaymentTypeID with its own cache list and
''' stored procedure.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' As above, two items sharing a tick-based ID make this False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "FTCPaymentType"
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal FTCPaymentTypeID As Integer? = Nothing) As CacheItem
        Dim c As New CacheItem(FTCPaymentTypeID)
        Dim da As SqlDataAdapter
        Dim dt As DataTable
        Dim cn As Connection
        Dim innerID As Long
        Dim dc As SqlCommand
        Dim recCnt As Integer
        c.ProcName = "usp_GetFTCPaymentType"
        c.RootName = "FTCPaymentType"
        c.RootDisplayName = "FTCPaymentType"
        Dim authUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try
            'housekeep any expired items
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Each item present at the start is taken once and re-added only while its expiry
                ' is still ahead.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            ' A truncated item serves only the same FTCPaymentTypeID; a complete item loaded with
            ' no ID serves any request and is narrowed by ApplyLinq.
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i As CacheItem) i.ExpiryDateTime)
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.FTCPaymentTypeID, FTCPaymentTypeID) Then
                        'special handling if this is a previous MaxRows call
                        c = item
                        Exit For
                    End If
                Else
                    If Not item.FTCPaymentTypeID.HasValue OrElse GeneralHelpers.ExactMatch(item.FTCPaymentTypeID, FTCPaymentTypeID) Then
                        c = item
                        Exit For
                    End If
                End If
            Next
            If c.MasterData Is Nothing Then
                'not yet cached
                c.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry and row limit are looked up for usp_GetFTCPaymentType.
                c.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetFTCPaymentType)
                c.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetFTCPaymentType)
                c.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetFTCPaymentType)
                cn = New Connection
                da = New SqlDataAdapter
                dt = New DataTable
                innerID = Date.Now.Ticks
                c.Parameters = c.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If
                    dc = New SqlCommand With {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = c.QueryTimeout,
                        .CommandText = c.ProcName
                        }
                    dc.Parameters.AddRange(c.SQLParameters.ToArray)
                    da.SelectCommand = dc
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    recCnt = dt.Rows.Count
                    ' Rows beyond MaxRows are dropped and IsMaxRows is set, which limits later
                    ' reuse of this item to the same ID.
                    If recCnt > c.MaxRows Then
                        c.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(c.MaxRows.Value).CopyToDataTable
                    End If
                    c.MasterData = dt
                    CacheItemList.Add(c)
                    c.Finalise(authUserName, innerID, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    c.Finalise(authUserName, innerID, Nothing, Nothing, sqlEx, False)
                Catch otherEx As Exception
                    c.Finalise(authUserName, innerID, Nothing, otherEx, Nothing, False)
                Finally
                    If cn IsNot Nothing Then
                        cn.CloseConn()
                    End If
                    cn.Dispose()
                    da.Dispose()
                End Try
                ' A failure returns the item unfiltered and skips the max-rows hook.
                If Not c.Success Then
                    Return c
                End If
            End If
            If c.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(c)
            End If

            'apply the linq param filters
            Return c.ApplyLinq(FTCPaymentTypeID)
        Finally
            ' Hides the busy indicator on every exit path.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
