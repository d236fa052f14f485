' Serves rows from the usp_GetTaxSelfEmploymentVehicle_NonUSSimpleList stored procedure for one
' tax return and keeps the results in an in-memory list of cache items that expire. API.Get first
' applies the row-security rule and resolves the caller's user name. It then drops expired entries
' and either reuses a cached result with the same TaxReturnID or runs the procedure and caches the
' new table. Results that reach the end leave through CacheItem.ApplyLinq, which hands back a new
' item with its own table: a full copy, or the rows filtered to the caller's clients. Fields holds
' the column names the filter reads.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxSelfEmploymentVehicle_NonUSSimpleList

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
        CacheName = "TaxSelfEmploymentVehicle_NonUSSimpleList"
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' TaxReturnID keys both the cache lookup and the procedure parameter, while WebUID drives the
    ''' user-name lookup and the client filter. The outer Finally hides the hourglass on every exit,
    ''' including the early returns.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Nullable(Of Integer) = Nothing, Optional WebUID As Nullable(Of Integer) = Nothing) As CacheItem

        Dim returnValue As New CacheItem(TaxReturnID)
        returnValue.ProcName = "usp_GetTaxSelfEmploymentVehicle_NonUSSimpleList"
        returnValue.RootName = "TaxSelfEmploymentVehicle_NonUSSimpleList"
        returnValue.RootDisplayName = "TaxSelfEmploymentVehicle_NonUSSimpleList"

        Dim userName As String = Nothing

        TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' With row security on, a call without WebUID gets a finalised item with no data,
            ' before the cache or the database is touched.
            If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                returnValue.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return returnValue
            End If

            If WebUID.HasValue Then
                ' A failed security lookup ends the call with that lookup's error message;
                ' otherwise the composite user name from its first row is passed to Finalise
                ' below.
                Dim securityItem As TELRAREL.Common.DAL.Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not securityItem.Success Then
                    returnValue.Finalise(userName, Nothing, securityItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return returnValue
                End If
                userName = securityItem.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Purges expired entries: the loop runs once per item counted at the start, taking one
            ' item each pass and re-adding it only if its expiry is still ahead, e.g. three items
            ' with one expired leave two.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Newest expiry is checked first, so the freshest matching entry wins; both branches
            ' require the same TaxReturnID match, so capped and uncapped entries are chosen alike.
            For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cachedItem.IsMaxRows Then
                    If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        returnValue = cachedItem
                        Exit For
                    End If
                ElseIf TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                    returnValue = cachedItem
                    Exit For
                End If
            Next

            ' Without a cache hit the fresh item still has no MasterData, and that is what sends
            ' the call to the database.
            If returnValue.MasterData Is Nothing Then
                ' The current tick count becomes the new entry's ID, the value CacheExists looks
                ' up.
                returnValue.CacheItemID = DateTime.Now.Ticks
                returnValue.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle_NonUSSimpleList)
                returnValue.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle_NonUSSimpleList)
                returnValue.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle_NonUSSimpleList)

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

                    ' Rows beyond the cap are dropped and the item is flagged, e.g. a cap of 500
                    ' with 650 rows returned keeps the first 500 and sets IsMaxRows.
                    If dt.Rows.Count > returnValue.MaxRows Then
                        returnValue.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(returnValue.MaxRows.Value).CopyToDataTable()
                    End If

                    returnValue.MasterData = dt
                    ' The item is cached before Finalise, so the cached entry and the item
                    ' finalised here are the same object.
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

                ' Stopping rests on Success as left by Finalise; a failed fetch returns without
                ' the max-rows handler or the filter.
                If Not returnValue.Success Then
                    Return returnValue
                End If
            End If

            ' The max-rows handler fires for reused capped entries as well as fresh fetches.
            If returnValue.IsMaxRows Then
                TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(returnValue)
            End If

            ' The caller receives the new item built by ApplyLinq, not the cached entry.
            Return returnValue.ApplyLinq(WebUID)
        Finally
            TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class

Public Class CacheExpiry
End Class

''' <summary>
''' A cache entry keyed by TaxReturnID; it holds the stored result and also builds the procedure
''' parameters from that key.
''' </summary>
Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxReturnID As Nullable(Of Integer)

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' The list is built anew on each read, so it always carries the current TaxReturnID,
            ' including a null one.
            Return New List(Of SqlParameter) From {ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)}
        End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters as SQLParameters, in a separate list instance.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim l As New List(Of SqlParameter)
            l.AddRange(SQLParameters)
            Return l
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(TaxReturnID As Nullable(Of Integer))
        Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Copies the entry's metadata into a new item and gives it its own table: with WebUID, rows
    ''' limited to the caller's clients; without it, a full copy of MasterData.
    ''' </summary>
    Public Function ApplyLinq(WebUID As Nullable(Of Integer)) As CacheItem

        Dim returnValue As New CacheItem(Me.TaxReturnID)
        returnValue.CacheItemID = Me.CacheItemID
        returnValue.CacheExpiryMins = Me.CacheExpiryMins
        returnValue.ExpiryDateTime = Me.ExpiryDateTime
        returnValue.ProcName = Me.ProcName
        returnValue.RootName = Me.RootName
        returnValue.RootDisplayName = Me.RootDisplayName
        returnValue.IsMaxRows = Me.IsMaxRows

        Dim webClientsList As New List(Of Nullable(Of Integer))

        If WebUID.HasValue Then
            ' The client IDs visible to this WebUID come from the row-security data, reduced to
            ' distinct values.
            webClientsList = TELRAREL.Common.Helpers.GeneralHelpers.DistinctValues(Of Nullable(Of Integer))(TELRAREL.Common.Helpers.RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, TELRAREL.Common.DAL.Silos.RowSecurity.Fields.CLIENTID)
        End If

        If WebUID.HasValue Then
            Dim query As IEnumerable(Of DataRow)

            Try
                ' A row with no CLIENTID is kept for everyone; any other row is kept only if its
                ' client is in the list.
                query = (From row In MasterData Where (Not WebUID.HasValue OrElse Not row.Field(Of Nullable(Of Integer))(Fields.CLIENTID).HasValue OrElse webClientsList.Contains(row.Field(Of Nullable(Of Integer))(Fields.CLIENTID))) Select row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxSelfEmploymentVehicle_NonUSSimpleList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone returns a
            ' table with the same columns and no rows.
            If (query IsNot Nothing AndAlso query.Count > 0) Then
                returnValue.MasterData = query.CopyToDataTable()
            Else
                returnValue.MasterData = Me.MasterData.Clone()
            End If
        Else
            ' The caller gets a full copy, so changes made to it do not reach the cached table.
            returnValue.MasterData = Me.MasterData.Copy()
        End If


        Return returnValue
    End Function
End Class

''' <summary>
''' Column names in the procedure's result set; of these, ApplyLinq reads only CLIENTID.
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public SELFEMPLOYMENTVEHICLEFULLNAME As String = "SELFEMPLOYMENTVEHICLEFULLNAME"
    Public TAXRETURNID As String = "TAXRETURNID"
    Public TAXSELFEMPLOYMENTVEHICLEID As String = "TAXSELFEMPLOYMENTVEHICLEID"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module

End Namespace
