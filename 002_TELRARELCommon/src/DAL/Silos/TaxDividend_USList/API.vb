' Fetches the US dividend list for a tax return by running a stored procedure, and keeps the
' results in an in-memory list of CacheItem objects held by each API instance. Get first drops
' expired entries, then looks for a live entry whose TaxReturnID matches. On a miss it reads the
' timeout, expiry and row cap for the procedure, fills a DataTable, trims it to the cap and adds
' it to the cache before finalising. Callbacks on Helpers.RENNONOR show and hide a busy indicator
' around the work and are told when a result was capped.
Imports Microsoft.Data

Namespace DAL.Silos.TaxDividend_USList
    Public Class API
        ''' <summary>
        ''' Server, database and login used each time Get opens a connection on a cache miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Shared by every Get call on this instance; Get both removes expired items from it and
        ''' adds fresh ones.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxDividend_USList"
        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID, so both no match and a
        ''' duplicate ID give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) _
                                               item.CacheItemID = id
                                     ).Count = 1
            End Get
        End Property
        ''' <summary>
        ''' Returns the matching cached item or a newly queried one; when the query fails, the item
        ''' is returned uncached with Success false.
        ''' </summary>
        Function [Get](Optional TaxReturnID As Integer? = Nothing) As DAL.Silos.TaxDividend_USList.CacheItem
            Dim resultCacheItem As New CacheItem(TaxReturnID) ' For friendly intellisense
            '
            resultCacheItem.ProcName = "usp_GetTaxDividend_USList"
            resultCacheItem.RootName = "TaxDividend_USList"
            resultCacheItem.RootDisplayName = "TaxDividend_USList"
            '
            Dim FromSource As String = Nothing
            '
            Helpers.RENNONOR.LastActivityDateTime = DateTime.Now()
            '
            Try
                ' Each item present at the start is taken once and put back only if its
                ' ExpiryDateTime is still ahead, so expired items leave the cache; with three
                ' items of which one has expired, two remain.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next
                ' Latest expiry comes first, so the newest matching entry wins; capped or not, the
                ' same TaxReturnID test decides the match.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            resultCacheItem = item
                            Exit For
                        End If
                    Else
                        If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                            resultCacheItem = item
                            Exit For
                        End If
                    End If
                Next
                '
                If resultCacheItem.MasterData Is Nothing Then
                    ' This branch runs only on a cache miss, since every cached item already holds
                    ' MasterData; the tick count becomes the ID that CacheExists looks up.
                    resultCacheItem.CacheItemID = DateTime.Now.Ticks()
                    resultCacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDividend_USList)
                    resultCacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDividend_USList)
                    resultCacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDividend_USList)
                    '
                    Dim clsConn As New DAL.Framework.Connection
                    Dim sqlCmd As SqlClient.SqlCommand
                    Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
                    Dim sqlDataTable As New DataTable
                    Dim QueryStartTicks As Long = DateTime.Now.Ticks()
                    ' SQLParameters builds a new list on each read, so the command below gets its
                    ' own parameter objects.
                    resultCacheItem.Parameters = resultCacheItem.SQLParameters
                    '
                    Try
                        Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        '
                        If Not clsConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open becomes a general Exception carrying the connection
                            ' error, which the second Catch passes to Finalise.
                            Throw New Exception(clsConn.ConnectionError)
                        End If
                        '
                        sqlCmd = New SqlClient.SqlCommand
                        '
                        With sqlCmd
                            .Connection = clsConn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = resultCacheItem.QueryTimeout
                            .CommandText = resultCacheItem.ProcName
                            '
                            .Parameters.AddRange(resultCacheItem.SQLParameters.ToArray)
                        End With
                        '
                        sqlDataAdapter.SelectCommand = sqlCmd
                        '
                        sqlDataTable.BeginLoadData()
                        sqlDataAdapter.Fill(sqlDataTable)
                        sqlDataTable.EndLoadData()
                        '
                        Dim ResultsRowCount As Integer = sqlDataTable.Rows.Count()
                        ' MaxRows is nullable; when it is Nothing the comparison yields Nothing
                        ' and no cap applies. With MaxRows 500 and 620 rows returned, IsMaxRows is
                        ' set and the first 500 rows are kept.
                        If ResultsRowCount > resultCacheItem.MaxRows Then
                            resultCacheItem.IsMaxRows = True
                            sqlDataTable = (From row In sqlDataTable
                                            Take resultCacheItem.MaxRows.Value).CopyToDataTable
                        End If
                        '
                        resultCacheItem.MasterData = sqlDataTable
                        '
                        CacheItemList.Add(resultCacheItem)
                        '
                        resultCacheItem.Finalise(FromSource, QueryStartTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlClient.SqlException
                        ' SQL errors go in a different Finalise slot from other errors; either way
                        ' the item never reached the cache, because Add comes after Fill.
                        resultCacheItem.Finalise(FromSource, QueryStartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        resultCacheItem.Finalise(FromSource, QueryStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        If clsConn IsNot Nothing Then
                            clsConn.CloseConn()
                        End If
                        clsConn.Dispose()
                        sqlDataAdapter.Dispose()
                    End Try
                    ' A failed query returns here, skipping the capped-result callback.
                    If Not resultCacheItem.Success Then
                        Return resultCacheItem
                    End If
                End If
                '
                If resultCacheItem.IsMaxRows Then
                    ' Fires for a capped item whether it was just queried or came from the cache.
                    Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(resultCacheItem)
                End If
                '
                Return resultCacheItem
                '
            Finally
                ' Runs on every return, including cache hits where the indicator was never shown.
                Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
