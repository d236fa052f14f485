' Returns rows from the usp_GetTaxSelfEmploymentVehicle_USList stored procedure for a tax return
' and, optionally, one self-employment record, caching results in memory until they expire.
' API.Get drops expired entries and looks for a cached result that can answer the request. Failing
' that, it runs the procedure with both IDs and caches the table. CacheItem.ApplyLinq then narrows
' a new copy of the table to the requested TaxSelfEmploymentID. That lets an entry cached without
' that ID serve requests for specific IDs of the same return. No user or row-security check is
' made on this path.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxSelfEmploymentVehicle_USList

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' True only when exactly one cached item carries this ID; no match and several matches both
    ''' give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "TaxSelfEmploymentVehicle_USList"
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Both IDs go to the procedure and to the cache match, and only TaxSelfEmploymentID is passed
    ''' on to ApplyLinq for filtering; the outer Finally hides the hourglass on every exit.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Nullable(Of Integer) = Nothing, Optional TaxSelfEmploymentID As Nullable(Of Integer) = Nothing) As CacheItem

        Dim returnValue As New CacheItem(TaxReturnID, TaxSelfEmploymentID)
        returnValue.ProcName = "usp_GetTaxSelfEmploymentVehicle_USList"
        returnValue.RootName = "TaxSelfEmploymentVehicle_USList"
        returnValue.RootDisplayName = "TaxSelfEmploymentVehicle_USList"

        Dim userName As String = Nothing

        TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' Purges expired entries: each pass takes one item and re-adds it only while its
            ' expiry is ahead, so after the loop only unexpired items remain.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            Dim cachedItem As CacheItem
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' A capped entry holds only part of its rows, so it is reused only when both IDs
                ' match exactly.
                If cachedItem.IsMaxRows Then
                    If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) AndAlso TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.TaxSelfEmploymentID, TaxSelfEmploymentID) Then
                        returnValue = cachedItem
                        Exit For
                    End If
                ElseIf TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) AndAlso (Not cachedItem.TaxSelfEmploymentID.HasValue OrElse TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.TaxSelfEmploymentID, TaxSelfEmploymentID)) Then
                    returnValue = cachedItem
                    Exit For
                End If
            Next

            ' Without a cache hit the item still has no MasterData, which sends the call to the
            ' database with fresh ID, timeout, expiry and cap settings.
            If returnValue.MasterData Is Nothing Then
                returnValue.CacheItemID = DateTime.Now.Ticks
                returnValue.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle_USList)
                returnValue.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle_USList)
                returnValue.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle_USList)

                Dim conn As New Connection()
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter()
                Dim dt As New DataTable()
                Dim startTicks As Long = DateTime.Now.Ticks

                returnValue.Parameters = returnValue.SQLParameters

                Try
                    TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is raised as an exception so the Catch below records the
                    ' connection's error text through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = returnValue.QueryTimeout, .CommandText = returnValue.ProcName}
                    cmd.Parameters.AddRange(returnValue.SQLParameters.ToArray())
                    adapter.SelectCommand = cmd

                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    ' Rows past the cap are dropped and IsMaxRows is set, which restricts later
                    ' reuse of this entry to exact ID matches.
                    If dt.Rows.Count > returnValue.MaxRows Then
                        returnValue.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(returnValue.MaxRows.Value).CopyToDataTable()
                    End If

                    returnValue.MasterData = dt
                    ' Cached before Finalise, so the cached entry is the same object finalised
                    ' here.
                    CacheItemList.Add(returnValue)
                    returnValue.Finalise(userName, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    returnValue.Finalise(userName, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    returnValue.Finalise(userName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed fetch, judged by Success after Finalise, returns without the handler or
                ' the filter.
                If Not returnValue.Success Then
                    Return returnValue
                End If
            End If

            If returnValue.IsMaxRows Then
                TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(returnValue)
            End If

            ' The requested ID is passed rather than the cached item's, because a reused entry may
            ' have been fetched without one.
            Return returnValue.ApplyLinq(TaxSelfEmploymentID)
        Finally
            TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class

Public Class CacheExpiry
End Class

''' <summary>
''' A cache entry keyed by TaxReturnID and TaxSelfEmploymentID; both keys feed the procedure
''' parameters.
''' </summary>
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxReturnID As Nullable(Of Integer)
    Public Property TaxSelfEmploymentID As Nullable(Of Integer)

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Rebuilt on each read, so the parameters carry the current values of both keys, nulls
            ' included.
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID), ParameterHelper.CreateParameter("TaxSelfEmploymentID", SqlDbType.Int, ParameterDirection.Input, TaxSelfEmploymentID)}
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim l As New List(Of SqlParameter)
            l.AddRange(SQLParameters)
            Return l
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(TaxReturnID As Nullable(Of Integer), TaxSelfEmploymentID As Nullable(Of Integer))
        Me.TaxReturnID = TaxReturnID
        Me.TaxSelfEmploymentID = TaxSelfEmploymentID
    End Sub

    ''' <summary>
    ''' Builds a new item with the entry's metadata and a table of its own, narrowed to the
    ''' requested TaxSelfEmploymentID.
    ''' </summary>
    Public Function ApplyLinq(TaxSelfEmploymentID As Nullable(Of Integer)) As CacheItem

        Dim returnValue As New CacheItem(Me.TaxReturnID, Me.TaxSelfEmploymentID)
        ' The requested ID replaces the one copied from the entry, so the filter below uses what
        ' the caller asked for.
        returnValue.TaxSelfEmploymentID = TaxSelfEmploymentID
        returnValue.CacheItemID = Me.CacheItemID
        returnValue.CacheExpiryMins = Me.CacheExpiryMins
        returnValue.ExpiryDateTime = Me.ExpiryDateTime
        returnValue.ProcName = Me.ProcName
        returnValue.RootName = Me.RootName
        returnValue.RootDisplayName = Me.RootDisplayName
        returnValue.IsMaxRows = Me.IsMaxRows

        If (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
            Dim query As IEnumerable(Of DataRow)

            Try
                ' A null requested ID keeps every row; otherwise only rows whose
                ' TAXSELFEMPLOYMENTID equals it are kept, e.g. a request for 12 drops rows with 11
                ' or with a null value.
                query = (From row In MasterData Where (returnValue.TaxSelfEmploymentID Is Nothing OrElse (returnValue.TaxSelfEmploymentID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.TAXSELFEMPLOYMENTID) = returnValue.TaxSelfEmploymentID)) Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxSelfEmploymentVehicle_USList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone returns a
            ' table with the same columns and no rows.
            If (query IsNot Nothing AndAlso query.Count > 0) Then
                returnValue.MasterData = query.CopyToDataTable()
            Else
                returnValue.MasterData = Me.MasterData.Clone()
            End If
        Else
            returnValue.MasterData = Me.MasterData.Copy()
        End If


        Return returnValue
    End Function
End Class

End Namespace
