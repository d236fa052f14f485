' Serves the state-filing simple list for a tax return. When a WebUID is given, it first resolves
' a run-as user name. It then reuses an unexpired cached result with the same TaxReturnID, or else
' calls the stored procedure and caches what it returns. The cache is a thread-safe
' BlockingCollection shared by all calls on one API instance, and expired entries are purged at
' the start of each lookup that gets past the user checks. Every successful result passes through
' ApplyLinq, so callers receive a per-call item rather than the cached one.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxStateFiling_SimpleList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxStateFiling_SimpleList"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this CacheItemID; IDs are set from
            ' DateTime.Now.Ticks when a fetch starts.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

        ' The new item carries the requested TaxReturnID, which both the cache match and
        ' SQLParameters use; it is replaced if a cached item matches.
        Dim item As New CacheItem(TaxReturnID)

        item.ProcName = "usp_GetTaxStateFiling_SimpleList"
        item.RootName = "TaxStateFiling_SimpleList"
        item.RootDisplayName = "TaxStateFiling_SimpleList"

        Dim runAs As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            'Workout RunAs
            'aka - Is row security applied?
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' With row security on, a call without a WebUID returns before any cache or
                ' database work, finalised with its last argument True and no data.
                item.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return item
            End If

            If WebUID.HasValue Then
                Dim DBUser_CacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not DBUser_CacheItem.Success Then
                    item.Finalise(runAs, Nothing, DBUser_CacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return item
                Else
                    ' The run-as name is COMPOSITEUSERNAME from the first row of the user lookup,
                    ' and it is passed to every later Finalise.
                    runAs = DBUser_CacheItem.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            'Remove expired cache items
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Each pass takes one item and re-adds it only if it has not expired. The loop
                ' bound is fixed at the count when the loop starts, so after that many passes live
                ' items are back and expired ones are gone.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Check for cache
            For Each cachedItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
                ' Items with the latest expiry are checked first, and the first whose TaxReturnID
                ' matches exactly is used.
                If cachedItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        Continue For
                    End If
                    item = cachedItem
                    Exit For
                Else
                    If Not GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        Continue For
                    End If
                    item = cachedItem
                    Exit For
                End If
            Next

            'DAL Database Interaction
            If item.MasterData Is Nothing Then

                'Setup new database interaction
                item.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry minutes and row cap are looked up per stored procedure from the
                ' data layer.
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxStateFiling_SimpleList)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxStateFiling_SimpleList)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxStateFiling_SimpleList)
                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim start_ticks As Long = DateTime.Now.Ticks
                item.Parameters = item.SQLParameters

                Try                 'Database Connection
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open throws with the connection's error text, which the general
                    ' catch below records on the item.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd = New SqlCommand
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = item.QueryTimeout
                    cmd.CommandText = item.ProcName
                    cmd.Parameters.AddRange(item.SQLParameters.ToArray())
                    da.SelectCommand = cmd

                    'Execute DB Call
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    'Check for MaxRows breach
                    Dim RowCount As Integer = dt.Rows.Count
                    If RowCount > item.MaxRows Then
                        item.IsMaxRows = True
                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                        ' only the first 500 rows are kept and cached.
                        dt = dt.AsEnumerable().Take(item.MaxRows).CopyToDataTable()
                    End If

                    ' The item joins the cache only after a successful fill, so a failed query is
                    ' run again on the next call.
                    item.MasterData = dt

                    'Update cache
                    CacheItemList.Add(item)

                    item.Finalise(runAs, start_ticks, Nothing, Nothing, Nothing, False)

                Catch ex1 As SqlException
                    ' SqlException and other exceptions go to separate Finalise arguments, both
                    ' passed with start_ticks.
                    item.Finalise(runAs, start_ticks, Nothing, Nothing, ex1, False)
                Catch ex2 As Exception
                    item.Finalise(runAs, start_ticks, Nothing, ex2, Nothing, False)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed fetch returns its own item directly, skipping the max-rows handler and
                ' ApplyLinq.
                If Not item.Success Then Return item

            End If

            ' The max-rows callback fires for fresh and cached capped results alike.
            If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

            ' ApplyLinq builds a new item with its own table, so changes made by the caller do not
            ' reach the cached MasterData.
            Return item.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit path, including the early returns made before the hourglass was
            ' shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
