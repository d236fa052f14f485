' Returns the self-employment vehicle simple list for a tax return, either from an in-memory cache
' or from the stored procedure. Row-secured requests without a WebUID are refused. Otherwise the
' user's composite name is resolved, expired cache entries are dropped, and the newest matching
' entry is reused. If none matches, a fresh query runs, is truncated to the row limit and is
' cached. The shared CacheItemList on the API instance carries results across calls, and each
' success path returns a per-caller copy from ApplyLinq.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxSelfEmploymentVehicle_USSimpleList
Partial Public Class API

#Region " Methods "
    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        Dim currentItem As CacheItem

        currentItem = New CacheItem(TaxReturnID) With
            {
                .ProcName = "usp_GetTaxSelfEmploymentVehicle_USSimpleList",
                .RootName = "TaxSelfEmploymentVehicle_USSimpleList",
                .RootDisplayName = "TaxSelfEmploymentVehicle_USSimpleList"
                }

        Dim q_UserComposite As String = Nothing
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' Block attempt to return ALL Row Security records in a single request unless an UID has been passed : *** prevents single page calls needlessly returning massive row-level security datasets ***
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' Row security without a WebUID ends here with an empty finalised item, touching
                ' neither the cache nor the database, so no unfiltered result is returned.
                currentItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return currentItem
            End If

            ' Check for WebUID for DBUser_DALSecurity results (else, no row-level security enforced)
            If WebUID.HasValue Then
                Dim UserNameResult As DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not UserNameResult.Success Then
                    currentItem.Finalise(q_UserComposite, Nothing, UserNameResult.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return currentItem
                End If

                ' Reads the first row, so a successful lookup must return at least one; the name
                ' goes into each later Finalise call.
                q_UserComposite = UserNameResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' Purge any dirty, stale cache item(s) in the queue
            For n = 1 To CacheItemList.Count
                ' The loop bound is read once, so each item present at the start is taken once.
                ' Unexpired items are re-added and expired ones are dropped, so 4 items with 1
                ' expired leave 3.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Return fresh cache item (if already in the Cache object)
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Newest expiry first, the first item whose TaxReturnID matches is reused, whether
                ' truncated or not; if none matches, currentItem stays the new item without data.
                If cachedItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        Continue For
                    Else
                        currentItem = cachedItem
                        Exit For
                    End If
                ElseIf GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                    currentItem = cachedItem
                    Exit For
                End If
            Next

            ' Execute datalayer call to obtain records and create a new cache object
            If currentItem.MasterData Is Nothing Then
                ' Only a new item lacks MasterData; its ID is the current tick count, and its
                ' timeout, expiry and row limit are per-procedure settings.
                currentItem.CacheItemID = DateTime.Now.Ticks
                currentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle_USSimpleList)
                currentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle_USSimpleList)
                currentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentVehicle_USSimpleList)

                ' 1. Connect to SQL and run proc on server
                ' 2. Populate and add CacheItem to internal List, applying cache attributes
                Dim sqlConn As New Connection
                Dim sqlCmd As SqlCommand
                Dim SQLAdapter As New SqlDataAdapter
                Dim SQLDataTable As New DataTable
                Dim StartTime As Long = DateTime.Now.Ticks

                ' Each read of SQLParameters builds new SqlParameter objects, so this list and the
                ' one added to the command are distinct, since ADO.NET rejects a parameter already
                ' in another collection.
                currentItem.Parameters = currentItem.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception so the catch records the connection error
                    ' through Finalise.
                    If Not sqlConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(sqlConn.ConnectionError)
                    End If

                    sqlCmd = New SqlCommand With {
                        .Connection = sqlConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = currentItem.QueryTimeout,
                        .CommandText = currentItem.ProcName
                    }
                    sqlCmd.Parameters.AddRange(currentItem.SQLParameters.ToArray)
                    SQLAdapter.SelectCommand = sqlCmd

                    SQLDataTable.BeginLoadData()
                    SQLAdapter.Fill(SQLDataTable)
                    SQLDataTable.EndLoadData()

                    Dim _rowCount As Integer = SQLDataTable.Rows.Count
                    Dim _maxRows As Integer? = currentItem.MaxRows
                    ' If MaxRows has no value, the comparison is Nothing and the branch is
                    ' skipped; with MaxRows 500 and 620 rows, IsMaxRows is set and the first 500
                    ' rows are kept.
                    If _rowCount > _maxRows Then
                        currentItem.IsMaxRows = True
                        SQLDataTable = SQLDataTable.AsEnumerable().Take(CInt(currentItem.MaxRows)).CopyToDataTable()
                    End If
                    currentItem.MasterData = SQLDataTable

                    ' Reached only after a successful fill, so failed queries are never cached.
                    CacheItemList.Add(currentItem)

                    currentItem.Finalise(q_UserComposite, StartTime, Nothing, Nothing, Nothing, False)
                Catch ExSql As SqlException
                    ' Handle SQL exceptions
                    currentItem.Finalise(q_UserComposite, StartTime, Nothing, Nothing, ExSql, False)
                Catch ex As Exception
                    ' Handle any non-SQL exceptions
                    currentItem.Finalise(q_UserComposite, StartTime, Nothing, ex, Nothing, False)
                Finally
                    ' Close connection to SQL server
                    sqlConn?.CloseConn()
                    sqlConn.Dispose()
                    SQLAdapter.Dispose()
                End Try

                ' Failed items return as they are, without the row-limit handler or row-security
                ' filtering.
                If Not currentItem.Success Then
                    Return currentItem
                End If
            End If

            If currentItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)

            ' Apply Linq filters in addition to whatever is already in the CacheItem.MasterData (disk cached proc results or otherwise)
            Return currentItem.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit, including early returns made before the hourglass was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
#End Region

End Class
End Namespace
