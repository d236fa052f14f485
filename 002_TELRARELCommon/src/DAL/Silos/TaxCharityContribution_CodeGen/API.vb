' Fetches TaxCharityContribution_CodeGen rows through a stored procedure and keeps the results in
' an in-memory cache for each API instance. Get first drops expired entries, then looks for a
' cached item with the same TaxReturnID, and queries the database only when none supplies data.
' Row counts above the configured MaxRows are cut down and flagged, and callers receive a filtered
' copy from CacheItem.ApplyLinq rather than the cached item.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Framework.DALBase
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxCharityContribution_CodeGen

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds the cached results for this instance; Get removes expired entries and adds fresh
        ''' ones.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxCharityContribution_CodeGen"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID, so zero matches or duplicate
                ' IDs both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ByVal IsFairMarketValue5000OrLess As Boolean = False, Optional ByVal IsFairMarketValueGreatThan5000 As Boolean = False, Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem
            Dim cache As New CacheItem(TaxReturnID)
            cache.ProcName = "usp_GetTaxCharityContribution_CodeGen"
            cache.RootName = "TaxCharityContribution_CodeGen"
            cache.RootDisplayName = "TaxCharityContribution_CodeGen"
            Dim sql As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' Takes Count items once each and re-adds only those whose ExpiryDateTime is still
                ' ahead, which drops expired entries. With the default queue ordering each
                ' re-added item goes to the back, so each item is visited once.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Scans from the latest expiry down, and both branches settle on the first item
                ' whose TaxReturnID ExactMatch accepts, so the newest matching entry wins.
                For Each existing As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If existing.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(existing.TaxReturnID, TaxReturnID) Then
                            Continue For
                        End If
                        cache = existing
                        Exit For
                    End If
                    If GeneralHelpers.ExactMatch(existing.TaxReturnID, TaxReturnID) Then
                        cache = existing
                        Exit For
                    End If
                Next

                ' Only a miss reaches the database; a reused item already carries MasterData.
                If cache.MasterData Is Nothing Then
                    cache.CacheItemID = DateTime.Now.Ticks
                    cache.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxCharityContribution_CodeGen)
                    cache.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxCharityContribution_CodeGen)
                    cache.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxCharityContribution_CodeGen)
                    Dim conn As New Connection()
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter()
                    Dim table As New DataTable()
                    Dim startTicks As Long = DateTime.Now.Ticks
                    cache.Parameters = cache.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cache.QueryTimeout, .CommandText = cache.ProcName}
                        ' SQLParameters builds new SqlParameter objects on each read, so the
                        ' command gets its own set, separate from cache.Parameters; an
                        ' SqlParameter cannot sit in two commands' collections.
                        cmd.Parameters.AddRange(cache.SQLParameters.ToArray())
                        adapter.SelectCommand = cmd
                        table.BeginLoadData()
                        adapter.Fill(table)
                        table.EndLoadData()
                        ' A null MaxRows makes this comparison Nothing, which If treats as False,
                        ' so no cut is made. Example: MaxRows 500 and 620 rows keeps the first 500
                        ' and sets IsMaxRows.
                        If table.Rows.Count > cache.MaxRows Then
                            cache.IsMaxRows = True
                            table = table.AsEnumerable().Take(cache.MaxRows.Value).CopyToDataTable()
                        End If
                        cache.MasterData = table
                        CacheItemList.Add(cache)
                        cache.Finalise(sql, startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        cache.Finalise(sql, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cache.Finalise(sql, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' On failure the item goes back as is, without the MaxRows handler or
                    ' ApplyLinq filtering.
                    If Not cache.Success Then
                        Return cache
                    End If
                End If

                If cache.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cache)
                End If
                Return cache.ApplyLinq(IsFairMarketValue5000OrLess, IsFairMarketValueGreatThan5000)
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
