' Serves the simplified non-US stock-option list for a tax return, and adds per-user row security
' on top of a cache shared by all users. Get rejects calls without a user ID when row security is
' on. It then resolves the user's name for logging, evicts expired entries and looks for an exact
' TaxReturnID match. On a miss it loads from the stored procedure, caps the rows at MaxRows and
' caches the result. Every successful path ends in ApplyLinq(WebUID), while failure paths return
' before filtering. A hide-hourglass callback runs in the outer Finally on every exit.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports Microsoft.Data.SqlClient
Namespace DAL.Silos.TaxEmploymentStockOption_NonUSSimpleList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxEmploymentStockOption_NonUSSimpleList"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' WebUID is not part of the cache key; it only drives the user lookup and the final row
    ''' filtering.
    ''' </summary>
    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem

        Dim result = New CacheItem(TaxReturnID) With {
            .ProcName = "usp_GetTaxEmploymentStockOption_NonUSSimpleList",
            .RootName = "TaxEmploymentStockOption_NonUSSimpleList",
            .RootDisplayName = "TaxEmploymentStockOption_NonUSSimpleList"
        }

        Dim currentUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' This returns before any user lookup, query or cache access. The outer Finally still
            ' calls the hide callback.
            If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True) 'Special case for Row Security - don't cache an empty result
                Return result
            End If

            If WebUID IsNot Nothing Then
                ' If the user lookup fails, its extended error message goes into Finalise and the
                ' call ends. On success, the code reads the first data row, so the lookup is
                ' expected to return at least one row.
                Dim u = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not u.Success Then
                    result.Finalise(currentUserName, Nothing, u.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return result
                End If
                ' This name is passed to every later Finalise call, so loads and errors are
                ' recorded against the user.
                currentUserName = u.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' The loop runs once per entry counted at the start. An entry survives only if its
            ' expiry is still in the future when it is taken.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Matching uses only TaxReturnID, so one cached entry serves every user and security
            ' is applied per call at the end.
            For Each item In CacheItemList.OrderByDescending(Function(c) c.ExpiryDateTime)
                If item.IsMaxRows Then
                    If Not ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For
                    result = item
                    Exit For
                End If
                If ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    result = item
                    Exit For
                End If
            Next

            If result.MasterData Is Nothing Then

                result.CacheItemID = DateTime.Now.Ticks
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcNames.usp_GetTaxEmploymentStockOption_NonUSSimpleList)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(ProcNames.usp_GetTaxEmploymentStockOption_NonUSSimpleList)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(ProcNames.usp_GetTaxEmploymentStockOption_NonUSSimpleList)

                Dim Connection As New Framework.Connection
                Dim SqlCmd As SqlCommand
                Dim sqlDA As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                ' Parameters keeps its own list apart from the command's list, because a
                ' SqlParameter can belong to only one collection.
                result.Parameters = result.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(Connection.ConnectionError)
                    End If

                    SqlCmd = New SqlCommand() With {
                        .Connection = Connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                    }
                    SqlCmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    sqlDA.SelectCommand = SqlCmd
                    dt.BeginLoadData()
                    sqlDA.Fill(dt)
                    dt.EndLoadData()

                    Dim masterDataRowCount = dt.Rows.Count
                    ' For example, with MaxRows 200 and 250 rows returned, 200 rows are kept and
                    ' IsMaxRows is set. If MaxRows is 0, CopyToDataTable receives no rows and
                    ' throws, which the general Catch records.
                    If masterDataRowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                    End If
                    result.MasterData = dt

                    ' The entry is added after the fill succeeds and before any user filtering, so
                    ' the cache holds the rows as loaded.
                    CacheItemList.Add(result)
                    result.Finalise(currentUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException

                    ' SQL errors and other errors go to separate Finalise arguments, so the two
                    ' kinds are recorded separately.
                    result.Finalise(currentUserName, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    result.Finalise(currentUserName, startTicks, Nothing, ex, Nothing, False)

                Finally

                    ' The connection and adapter are released whether the load succeeded or threw.
                    If Connection IsNot Nothing Then

                        Connection.CloseConn()

                    End If

                    Connection.Dispose()
                    sqlDA.Dispose()

                End Try

                ' A failed load is returned unfiltered and without the max-rows callback.
                If Not result.Success Then
                    Return result
                End If

            End If

            ' This also runs on cache hits, so reusing a truncated entry reports max-rows each
            ' time.
            If result.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            End If

            ' Both hits and fresh loads pass through ApplyLinq with the caller's WebUID, so
            ' filtering happens on every successful return.
            Return result.ApplyLinq(WebUID)

        Finally

            ' This hides the hourglass even on the early row-security and user-lookup returns,
            ' where it was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function
End Class
End Namespace
