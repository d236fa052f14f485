' Fetches TaxGift_TSJTypeCodeGen rows through a stored procedure and keeps them in an in-memory
' cache keyed by TaxReturnID. Get first removes expired entries, then reuses the newest remaining
' entry whose TaxReturnID matches exactly. Only when nothing usable is found does it query the
' database, cap the rows, add the result to CacheItemList and finalise the item. The hourglass and
' max-rows hooks are optional RENNONOR delegates, invoked with ?. so they are skipped when unset.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxGift_TSJTypeCodeGen
Public Class API

#Region " Private Members "
    Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region " Internal Properties "
    Friend Property CacheItemList() As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName() As String = "TaxGift_TSJTypeCodeGen"
#End Region

#Region " Public Properties "
    ''' <summary>
    ''' True only when exactly one cached item carries the ID, so duplicate IDs report False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region " Constructors "
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region " Public Methods"
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem

        Dim ci As New CacheItem(TaxReturnID) With {
            .ProcName = "usp_GetTaxGift_TSJTypeCodeGen",
            .RootName = "TaxGift_TSJTypeCodeGen",
            .RootDisplayName = "TaxGift_TSJTypeCodeGen"
        }
        Dim sc As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' Delete expired cache datasets
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Each pass removes one item and re-adds it only if it has not expired; the loop
                ' bound is read once, so each original item is visited once.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Get newest item in cache
            Dim maxRowItemFound As Boolean = False
            ' Both branches pick the first item, in descending expiry order, whose TaxReturnID
            ' exactly matches the request, and the loop stops there.
            For Each cached In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cached.IsMaxRows Then
                    ' Max rows dataset cannot used where searching multiple params
                    If GeneralHelpers.ExactMatch(cached.TaxReturnID, TaxReturnID) Then
                        maxRowItemFound = True
                        ci = cached
                    End If
                Else
                    If GeneralHelpers.ExactMatch(cached.TaxReturnID, TaxReturnID) Then
                        maxRowItemFound = True
                        ci = cached
                    End If
                End If
                If maxRowItemFound Then
                    Exit For
                End If
            Next

            ' MasterData still Nothing means no usable cached item was picked, so the database is
            ' queried.
            If ci.MasterData Is Nothing Then

                ' Creation ticks serve as the cache ID that CacheExists looks up.
                ci.CacheItemID = Date.Now.Ticks
                ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(EnumDAL.ApiRoutine.TaxGift_TSJTypeCodeGen_Get)
                ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(EnumDAL.ApiRoutine.TaxGift_TSJTypeCodeGen_Get)
                ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(EnumDAL.ApiRoutine.TaxGift_TSJTypeCodeGen_Get)

                Dim conn As New Connection
                Dim comm As SqlClient.SqlCommand
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                ' Start ticks are passed to Finalise on every outcome.
                Dim sw As Long = Date.Now.Ticks
                Dim rc As Integer

                ' SQLParameters builds a new list on each read, so this list and the one added to
                ' the command hold separate parameter objects.
                ci.Parameters = ci.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    comm = New SqlClient.SqlCommand() With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = ci.QueryTimeout,
                    .CommandText = ci.ProcName
                }
                    comm.Parameters.AddRange(ci.SQLParameters.ToArray)

                    da.SelectCommand = comm

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    rc = dt.Rows.Count
                    ' With MaxRows 500 and 750 rows returned, IsMaxRows becomes True and only the
                    ' first 500 rows are kept; if MaxRows has no value the comparison is not True
                    ' and nothing is trimmed.
                    If rc > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable
                    End If
                    ci.MasterData = dt

                    ' Reached only after a successful fill, so failed queries are never cached.
                    CacheItemList.Add(ci)

                    ci.Finalise(sc, sw, Nothing, Nothing, Nothing, False)

                Catch sqlExc As SqlClient.SqlException
                    ci.Finalise(sc, sw, Nothing, Nothing, sqlExc, False)
                Catch exc As Exception
                    ci.Finalise(sc, sw, Nothing, exc, Nothing, False)
                Finally
                    ' Runs after success or failure, releasing the connection and adapter before
                    ' Success is checked.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed item returns here without triggering the max-rows handler.
                If Not ci.Success Then
                    Return ci
                End If
            End If

            ' Fires for cache hits as well as fresh queries whenever the item was trimmed.
            If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)

            Return ci

        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
#End Region

End Class
End Namespace
