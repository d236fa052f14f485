' Fetches the simple list of self-employment expenses through a stored procedure and keeps the
' results in an in-memory cache owned by each API instance. Get checks row security and resolves
' the caller's username. It then drops expired cache entries and looks for a cached entry whose
' keys cover the request. The database is queried only when no entry matches. A fetched table is
' cached whole apart from the row cap, and every successful return passes through ApplyLinq, which
' builds a filtered copy for the requested keys and the user's clients.
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel

Namespace DAL.Silos.TaxSelfEmploymentExpense_USSimpleList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Cache shared by every Get call on this instance; the purge loop below takes entries out and
    ''' adds back the ones still valid.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxSelfEmploymentExpense_USSimpleList"
    ''' <summary>
    ''' True only when exactly one entry carries the ID, so either no match or a duplicate gives
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](ByVal Optional TaxReturnID As Integer? = Nothing, ByVal Optional TaxSelfEmploymentID As Integer? = Nothing,
    Optional ByVal WebUID As Integer? = Nothing
) As CacheItem
        ' Starts as a fresh item keyed by the requested IDs; a matching cache entry replaces it
        ' below.
        Dim result = New CacheItem(TaxReturnID, TaxSelfEmploymentID)
        result.ProcName = "usp_GetTaxSelfEmploymentExpense_USSimpleList"
        result.RootName = "TaxSelfEmploymentExpense_USSimpleList"
        result.RootDisplayName = "TaxSelfEmploymentExpense_USSimpleList"
        Dim currentUsername As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' no user logged in so don't allow data, always fail
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return result
            End If
            If WebUID.HasValue Then
                Dim dbUser As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not dbUser.Success Then
                    result.Finalise(currentUsername, Nothing, dbUser.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                ' Reads the username from the first row of the user lookup, so a successful lookup
                ' is expected to return at least one row.
                currentUsername = dbUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If
            ' Count is read once, so each entry present at the start is taken once; unexpired ones
            ' go back on the collection and expired ones are dropped.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            ' Latest expiry first, so the most recent matching entry wins.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                ' An entry that hit the row cap holds a truncated table, so it is reused only when
                ' both keys match exactly; a broader entry could be missing the requested rows.
                If item.IsMaxRows Then
                    ' we only need to match headers
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) AndAlso GeneralHelpers.ExactMatch(item.TaxSelfEmploymentID, TaxSelfEmploymentID) Then
                        result = item
                        Exit For
                    End If
                    Continue For
                End If
                ' A cached key of Nothing covers any requested value, e.g. an entry for return
                ' Nothing and employment 5 serves a request for return 12 and employment 5, and
                ' ApplyLinq later narrows its rows.
                If Not item.TaxReturnID.HasValue OrElse GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    If Not item.TaxSelfEmploymentID.HasValue OrElse GeneralHelpers.ExactMatch(item.TaxSelfEmploymentID, TaxSelfEmploymentID) Then
                        result = item
                        Exit For
                    End If
                    Continue For
                End If
            Next
            ' MasterData stays Nothing only on the fresh item, meaning no cache entry matched.
            If result.MasterData Is Nothing Then
                ' need to get from dal
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentExpense_USSimpleList)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentExpense_USSimpleList)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentExpense_USSimpleList)
                Dim connection As New Connection
                Dim adaptor As New SqlDataAdapter
                Dim table As New DataTable
                Dim startTime = Date.Now.Ticks
                result.Parameters = result.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If
                    Dim cmd = New SqlCommand() With {
                    .Connection = connection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = result.QueryTimeout,
                    .CommandText = result.ProcName
                }
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray())
                    adaptor.SelectCommand = cmd
                    table.BeginLoadData()
                    adaptor.Fill(table)
                    table.EndLoadData()
                    Dim rowCount = table.Rows.Count
                    ' With MaxRows 500 and 620 rows returned, the first 500 are kept and the item
                    ' is flagged; when MaxRows has no value the comparison is not True and the
                    ' table is kept whole.
                    If rowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        table = table.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                    End If
                    result.MasterData = table
                    ' Only a successful fetch enters the cache; an exception skips this line, so
                    ' failures are never reused.
                    CacheItemList.Add(result)
                    result.Finalise(currentUsername, startTime, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    ' SQL errors and other errors go to different Finalise arguments, so callers
                    ' can tell them apart.
                    result.Finalise(currentUsername, startTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(currentUsername, startTime, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on success and on failure, so the connection and adapter are released
                    ' either way.
                    connection?.CloseConn()
                    connection.Dispose()
                    adaptor.Dispose()
                End Try
                ' A failed fetch goes back as is, without the max-rows hook or filtering.
                If Not result.Success Then
                    Return result
                End If
            End If
            If result.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            End If
            ' Callers get a new item with its own table, so filtering never changes the cached
            ' MasterData.
            Return result.ApplyLinq(TaxReturnID, TaxSelfEmploymentID, WebUID)
        Finally
            ' Runs on every exit, including the early security returns that never showed the
            ' hourglass.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
