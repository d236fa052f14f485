' Runs the import stored procedure and caches its result per API instance, reusing cached data
' until it expires. Get first drops expired entries and picks the cached entry with the latest
' expiry. Only when none has data does it open a connection, fill a table and cap it at MaxRows.
' It also stores the new entry and reports the outcome through Finalise. The DAL hourglass hooks
' bracket the whole call, and the max-rows hook fires whenever the returned item was truncated.
Imports Microsoft.Data

Namespace DAL.Silos.TaxYear_CCHTaxReturnImport

Public Class API

    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

    Public Sub New(ByVal appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Shared by every Get on this instance.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxYear_CCHTaxReturnImport"

    ''' <summary>
    ''' True only when exactly one cached entry has this ID, so duplicates give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            If (From item In CacheItemList Where item.CacheItemID = id).Count = 1 Then Return True
            Return False
        End Get
    End Property

    Public Function [Get](
                            ) As CacheItem

        Dim item As New CacheItem With {
                .ProcName = "usp_GetTaxYear_CCHTaxReturnImport",
                .RootName = "TaxYear_CCHTaxReturnImport",
                .RootDisplayName = "TaxYear_CCHTaxReturnImport"
            }

        Dim errMsg As String = Nothing

        TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now()
        Try

            ' Runs once per entry present at the start. Each entry is taken out and put back only
            ' if it has not expired, which drops expired entries.
            For n = 1 To Me.CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
            Next

            ' The loop variable is the outer item, so after one pass it holds the entry with the
            ' latest expiry. When the list is empty, it keeps the freshly built item with no data.
            For Each item In (From cached In Me.CacheItemList Order By cached.ExpiryDateTime Descending)
                Exit For
            Next

            ' Only an entry without data goes to the database. A cached hit skips straight to the
            ' max-rows check.
            If item.MasterData Is Nothing Then

                ' Clock ticks serve as the cache ID.
                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxYear_CCHTaxReturnImport) '* IMPORTANT: Use the WebID of the tab, not the driver WebID
                item.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxYear_CCHTaxReturnImport) '* IMPORTANT: Use the WebID of the tab, not the driver WebID
                item.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxYear_CCHTaxReturnImport) '* IMPORTANT: Use the WebID of the tab, not the driver WebID

                Dim conn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adptr As New SqlClient.SqlDataAdapter
                Dim View As New DataTable()

                Dim stopWatchStart As Long = Date.Now.Ticks
                item.Parameters = item.SQLParameters
                Try

                    TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open throws, and the catch blocks below hand that error to
                    ' Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = True Then
                        Throw New Exception(conn.ConnectionError)
                    Else

                        cmd = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                        adptr.SelectCommand = cmd
                        View.BeginLoadData()
                        adptr.Fill(View)
                        View.EndLoadData()

                        'Enforce MaxRows
                        Dim rowCount As Integer = View.Rows.Count
                        ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows becomes
                        ' True and only the first 500 rows are kept.
                        If rowCount > item.MaxRows Then 'If row count of unfiltered MasterData exceeds MaxRows
                            item.IsMaxRows = True
                            'Reduce the number of rows in MasterData to MaxRows
                            View = (From row In View Take (item.MaxRows)).CopyToDataTable
                        End If

                        item.MasterData = View

                        ' The entry is cached before Finalise runs, so later calls can reuse it.
                        Me.CacheItemList.Add(item)

                        item.Finalise(errMsg, stopWatchStart, Nothing, Nothing, Nothing, False)

                    End If


                Catch sqlex As SqlClient.SqlException
                    ' SQL errors and other errors go to different Finalise arguments. Finalise
                    ' sets the Success flag that is checked after the Try.
                    item.Finalise(errMsg, stopWatchStart, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    item.Finalise(errMsg, stopWatchStart, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adptr.Dispose()
                End Try

                ' A failed load returns at once, without the max-rows hook.
                If item.Success = False Then Return item

            End If

            ' Cached entries keep IsMaxRows, so the hook also fires on cache hits of truncated
            ' data.
            If item.IsMaxRows Then
                TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(item)
            End If

            Return item

        Finally
            ' Runs on every exit, including early returns and errors, so the hourglass shown
            ' during a load is always hidden.
            TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
