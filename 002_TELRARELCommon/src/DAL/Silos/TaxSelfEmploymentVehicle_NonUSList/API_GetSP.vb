' Returns vehicle rows for a tax return, from the in-memory cache when a usable entry exists and
' otherwise fetched by stored procedure and cached. Each call first drops expired entries, then
' looks for the newest matching one. On a miss it queries the database, caps the row count and
' adds the full result to CacheItemList. Either way the entry is narrowed in memory by ApplyLinq,
' so the cache keeps unfiltered data while callers get copies.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmploymentVehicle_NonUSList
Partial Public Class API

#Region "Get"

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional TaxSelfEmploymentID As Integer? = Nothing) As CacheItem

        Dim cacheEntry = New CacheItem(TaxReturnID, TaxSelfEmploymentID)

        cacheEntry.ProcName = "usp_GetTaxSelfEmploymentVehicle_NonUSList"
        cacheEntry.RootName = "TaxSelfEmploymentVehicle_NonUSList"
        cacheEntry.RootDisplayName = "TaxSelfEmploymentVehicle_NonUSList"

        Dim ErrorText As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' Each item is taken once and re-added only if its ExpiryDateTime is still in the
            ' future, so expired entries leave the cache. The loop bound is read once, so items
            ' added while it runs are not revisited.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' find the latest not expired
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A truncated entry holds only part of the data, so it serves only the exact same
                ' key pair. A complete entry with no TaxSelfEmploymentID holds every row for the
                ' return and serves any TaxSelfEmploymentID, which ApplyLinq then filters.
                ' Example: a full entry for return 10 with ID Nothing answers Get(10, 3).
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) AndAlso GeneralHelpers.ExactMatch(item.TaxSelfEmploymentID, TaxSelfEmploymentID) Then
                        cacheEntry = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) AndAlso
            ((item.TaxSelfEmploymentID Is Nothing) OrElse
            (GeneralHelpers.ExactMatch(item.TaxSelfEmploymentID, TaxSelfEmploymentID))) Then
                        cacheEntry = item
                        Exit For
                    End If
                End If
            Next

            ' MasterData is still Nothing when no cached item matched, so the fresh entry built
            ' above must be filled.
            If cacheEntry.MasterData Is Nothing Then

                cacheEntry.CacheItemID = DateTime.Now.Ticks

                cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle_NonUSList)
                cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle_NonUSList)
                cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle_NonUSList)

                Dim cn As New DAL.Framework.Connection

                Dim sqlAdapter As New SqlDataAdapter

                Dim dt As New DataTable

                Dim CacheItemID = DateTime.Now.Ticks

                cacheEntry.Parameters = cacheEntry.SQLParameters
                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    Else
                        Dim cmd As New SqlCommand With {
                            .Connection = cn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheEntry.QueryTimeout,
                            .CommandText = cacheEntry.ProcName
                        }
                        cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
                        sqlAdapter.SelectCommand = cmd
                        dt.BeginLoadData()
                        sqlAdapter.Fill(dt)
                        dt.EndLoadData()
                        ' MaxRows is nullable, and when it is Nothing the comparison gives
                        ' Nothing, so no cap applies. Example: 1200 rows with MaxRows 1000 keep
                        ' the first 1000 and flag the entry as truncated.
                        If dt.Rows.Count > cacheEntry.MaxRows Then
                            cacheEntry.IsMaxRows = True
                            dt = (From row In dt.AsEnumerable Take cacheEntry.MaxRows.Value).CopyToDataTable
                        End If
                        cacheEntry.MasterData = dt
                        ' The full, unfiltered table is cached before Finalise runs.
                        CacheItemList.Add(cacheEntry)
                        cacheEntry.Finalise(ErrorText, CacheItemID, Nothing, Nothing, Nothing, False)
                    End If

                Catch ex As SqlException
                    cacheEntry.Finalise(ErrorText, CacheItemID, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheEntry.Finalise(ErrorText, CacheItemID, Nothing, ex, Nothing, False)
                Finally
                    cn?.CloseConn()
                    cn.Dispose()
                    sqlAdapter.Dispose()
                End Try

                ' On failure the unfiltered entry is returned as it is, so callers must check
                ' Success.
                If Not cacheEntry.Success Then
                    Return cacheEntry
                End If

            End If

            If cacheEntry.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)
            End If
            ' Returns a new, filtered item, while the cached entry keeps all its rows.
            Return cacheEntry.ApplyLinq(TaxSelfEmploymentID)

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try


    End Function

#End Region

End Class
End Namespace
