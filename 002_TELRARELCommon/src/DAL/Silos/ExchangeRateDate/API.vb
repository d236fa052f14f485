' Reads, saves and deletes exchange-rate date rows through three stored procedures, and keeps read
' results in memory so that later reads with compatible filters skip the database. Get first
' evicts expired items from the shared CacheItemList, then looks for a reusable item. Only on a
' miss does it open a connection, fill a DataTable, trim it to the configured row cap and add the
' item to the list. Save and Delete run a non-query procedure and report through a ProcResult, and
' their Finally blocks expire related cache whether or not the call succeeded. Each public method
' stamps RENNONOR.LastActivityDateTime and ends by invoking HideDALHourGlass in an outer Finally.
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ExchangeRateDate
    Public Class API

#Region " Members "

        ''' <summary>
        ''' Holds each read result for this instance; Get is the only code here that adds to it or
        ''' removes from it. BlockingCollection lets concurrent callers TryTake and Add without
        ''' extra locking in this class.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "ExchangeRateDate"

        ''' <summary>
        ''' Set once by the constructor and used to open a fresh connection for every database call.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " Properties "

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has the given ID. IDs come from
                ' DateTime.Now.Ticks, so two items stamped in the same tick would make this False.
                Return Me.CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' A filter left as Nothing means it was not supplied. The result is the matched or freshly
        ''' fetched item after ApplyLinq narrows it, or the unfiltered item when the fetch failed.
        ''' </summary>
        Public Function [Get](Optional CurrencyID? As Integer = Nothing, Optional DateFrom? As Date = Nothing, Optional DateTo? As Date = Nothing, Optional ExchangeRateSourceID? As Integer = Nothing) As CacheItem

            ' The fresh item carries the requested filters and is replaced if a cached match is
            ' found. If it is kept, its MasterData is still Nothing, which triggers the database
            ' fetch below.
            Dim cacheItem As New CacheItem(CurrencyID, DateFrom, DateTo, ExchangeRateSourceID)
            cacheItem.ProcName = "usp_GetExchangeRateDate"
            cacheItem.RootName = "ExchangeRateDate"
            cacheItem.RootDisplayName = "ExchangeRateDate"
            Dim successMessage As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            ' ======================
            Try
                ' ======================

                ' ----------------------------------------------------------------------
                ' BEGIN: Clean expired cache
                ' ----------------------------------------------------------------------
                For n = 1 To Me.CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Each pass takes one item and puts it back only if it has not expired; the
                    ' For bound is read once, so each existing item is visited once. Example: with
                    ' 3 items of which 1 has expired, there are 3 takes and 2 re-adds, leaving 2.
                    If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
                Next
                ' ----------------------------------------------------------------------
                ' END: Clean expired cache
                ' ----------------------------------------------------------------------

                For Each itemCacheItem As CacheItem In Me.CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)
                    ' Items are scanned latest expiry first, so the freshest match wins. A capped
                    ' item holds only a truncated slice, so it is reused only when all four
                    ' filters match exactly, including both being Nothing.
                    If itemCacheItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(itemCacheItem.CurrencyID, CurrencyID) AndAlso GeneralHelpers.ExactMatch(itemCacheItem.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(itemCacheItem.DateTo, DateTo) AndAlso GeneralHelpers.ExactMatch(itemCacheItem.ExchangeRateSourceID, ExchangeRateSourceID) Then
                            cacheItem = itemCacheItem
                            Exit For
                        End If
                    Else
                        ' An uncapped item with no currency or no source filter holds every row
                        ' for its date range, so it can serve a narrower request. Example: a
                        ' cached item with CurrencyID Nothing and the same dates serves a request
                        ' for CurrencyID 5, and ApplyLinq later keeps only currency 5. The dates
                        ' must still match exactly at both ends.
                        If Not itemCacheItem.CurrencyID.HasValue OrElse GeneralHelpers.ExactMatch(itemCacheItem.CurrencyID, CurrencyID) Then
                            If GeneralHelpers.ExactMatch(itemCacheItem.DateFrom, DateFrom) AndAlso GeneralHelpers.ExactMatch(itemCacheItem.DateTo, DateTo) Then
                                If Not itemCacheItem.ExchangeRateSourceID.HasValue OrElse GeneralHelpers.ExactMatch(itemCacheItem.ExchangeRateSourceID, ExchangeRateSourceID) Then
                                    cacheItem = itemCacheItem
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next itemCacheItem

                ' Items are only added to the list after MasterData is set, so Nothing here means
                ' no cached match and the database must be queried.
                If cacheItem.MasterData Is Nothing Then

                    ' ----------------------------------------------------------------------
                    ' BEGIN: This info is stored in the cache item so that the item can be refreshed if required by the user (click ABC button)
                    ' ----------------------------------------------------------------------
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetExchangeRateDate)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetExchangeRateDate)
                    ' MaxRows is nullable; when it is Nothing, the row-count comparison below
                    ' yields Nothing, which If treats as False, so no trimming happens.
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetExchangeRateDate)
                    ' ----------------------------------------------------------------------
                    ' END: This info is stored in the cache item so that the item can be refreshed if required by the user (click ABC button)
                    ' ----------------------------------------------------------------------

                    Dim cn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable

                    ' Captured before the connection opens and passed to Finalise on the success
                    ' path and on both failure paths.
                    Dim startTick As Long = DateTime.Now.Ticks
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        ' Invoked only on a cache miss; the null-conditional call does nothing
                        ' when no handler is assigned.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' ----------------------------------------------------------------------
                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(cn.ConnectionError)

                        ' A failed OpenConn is turned into an ordinary exception, so the general
                        ' Catch below records it on the item instead of letting it reach the
                        ' caller.
                        cmd = New SqlCommand
                        cmd.Connection = cn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = cacheItem.QueryTimeout
                        cmd.CommandText = cacheItem.ProcName
                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        da.SelectCommand = cmd

                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads rows; EndLoadData turns them back on.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Holds the row count, not an index.
                        Dim lastIndex As Integer = dt.Rows.Count

                        ' Trim the datatable if necessary (if maxrows setting applies)
                        If lastIndex > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            ' Example: with 1,200 rows returned and MaxRows 1,000, IsMaxRows is
                            ' set and only the first 1,000 rows are kept. That makes this item
                            ' usable later only for an exact filter match.
                            dt = dt.AsEnumerable().Take(cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        ' MasterData is assigned before the Add so that no other caller can find
                        ' this item in the list without data. Failed fetches never reach the Add,
                        ' so they are not cached and the next call retries.
                        cacheItem.MasterData = dt
                        Me.CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(successMessage, startTick)

                    Catch dbEx As SqlException
                        ' Just assign the *dbEx* to success (rather than *return value*) reflecting failure
                        cacheItem.Finalise(errorMessage:=successMessage, startTick:=startTick, sqlException:=dbEx)

                    Catch ex As System.Exception
                        ' Just assign the *ex* to success (rather than *return value*) reflecting failure
                        cacheItem.Finalise(errorMessage:=successMessage, startTick:=startTick, ex:=ex)

                    Finally
                        ' Runs on every path, so the connection is closed and the adapter disposed
                        ' even after a failure.
                        If cn IsNot Nothing Then cn.CloseConn()
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    ' Success is read after Finalise has run on one of the three paths. A failed
                    ' item is returned unfiltered and without the max-rows handler.
                    If Not cacheItem.Success Then Return cacheItem

                End If

                ' Fires for a capped item whether it was just fetched or reused from cache.
                If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

                ' Only currency and source are passed because the dates already matched exactly;
                ' this is where a broader cached item is narrowed to the request.
                Return cacheItem.ApplyLinq(CurrencyID, ExchangeRateSourceID)

                ' ======================
            Finally
                ' ======================
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Never throws for database errors; the caller must check the returned ProcResult.
        ''' ExchangeRateDateID goes in and is read back from the same parameter after execution.
        ''' </summary>
        Public Function Save(CurrencyID? As Integer, ExchangeRate? As Decimal, ExchangeRateDate? As Date, ExchangeRateDateID? As Integer, ExchangeRateSourceID? As Integer) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim successMessage As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            ' ======================
            Try
                ' ======================

                parameters.Add(Helpers.ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ExchangeRate", SqlDbType.Decimal, ParameterDirection.Input, ExchangeRate))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ExchangeRateDate", SqlDbType.Date, ParameterDirection.Input, ExchangeRateDate))
                ' InputOutput so the procedure can write the row's ID back; it is read after
                ' ExecuteNonQuery.
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ExchangeRateDateID", SqlDbType.Int, ParameterDirection.InputOutput, ExchangeRateDateID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ExchangeRateSourceID", SqlDbType.Int, ParameterDirection.Input, ExchangeRateSourceID))

                ' Carries the parameter list and procedure name so that Finalise and callers can
                ' report what was run.
                Dim returnValue As New ProcResult With {
                    .ProcName = "usp_SaveExchangeRateDate",
                    .RootName = "ExchangeRateDate",
                    .Parameters = parameters,
                    .ProcType = ProcType.SAVE
                }
                ' Invoked inside the outer Try so the outer Finally always hides it again.
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' ----------------------------------------------------------------------
                Dim cn As New Connection
                Dim cmd As SqlCommand
                Dim startTick As Long = DateTime.Now.Ticks

                Try

                    ' ----------------------------------------------------------------------
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(cn.ConnectionError)

                    cmd = New SqlCommand
                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up on every save, unlike Get, which stores it on the
                    ' cache item.
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveExchangeRateDate)
                    cmd.CommandText = returnValue.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    cmd.ExecuteNonQuery()

                    ' A DBNull output is treated as failure. It goes through the general Catch, so
                    ' ReturnValue stays unset and Finalise records the error.
                    If cmd.Parameters("@ExchangeRateDateID").Value Is DBNull.Value Then
                        Throw New System.Exception("No value was returned for ExchangeRateDateID")
                    Else
                        ' The output value comes back as a boxed Int32, which DirectCast unboxes
                        ' into the nullable Integer.
                        returnValue.ReturnValue = DirectCast(cmd.Parameters("@ExchangeRateDateID").Value, Integer?)
                    End If

                    ' Post a customer cache expiry message to the backplane for both this processes cache and the web servers cache (if this Is the windows client)
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveExchangeRateDate)

                    ' Reached only after the output has been read and the cross-process expiry
                    ' posted; an exception from either goes to the catches instead.
                    returnValue.Finalise(successMessage, startTick)

                Catch dbEx As SqlException
                    ' Just assign the *dbEx* to success (rather than *return value*) reflecting failure
                    returnValue.Finalise(errorMessage:=successMessage, startTick:=startTick, sqlException:=dbEx)

                Catch ex As System.Exception
                    ' Just assign the *ex* to success (rather than *return value*) reflecting failure
                    returnValue.Finalise(errorMessage:=successMessage, startTick:=startTick, ex:=ex)

                Finally
                    ' Runs in Finally, so related cache is expired even when the save failed
                    ' partway. It runs before the connection is closed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                End Try

                Return returnValue

                ' ======================
            Finally
                ' ======================
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Same shape as Save with an input-only ID. Success means only that ExecuteNonQuery did
        ''' not throw; the number of rows affected is not checked.
        ''' </summary>
        Public Function Delete(ExchangeRateDateID? As Integer) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim successMessage As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            ' ======================
            Try
                ' ======================

                parameters.Add(Helpers.ParameterHelper.CreateParameter("ExchangeRateDateID", SqlDbType.Int, ParameterDirection.Input, ExchangeRateDateID))

                Dim returnValue As New ProcResult With {
                    .ProcName = "usp_DeleteExchangeRateDate",
                    .RootName = "ExchangeRateDate",
                    .Parameters = parameters,
                    .ProcType = ProcType.DELETE
                }
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' ----------------------------------------------------------------------
                Dim cn As New Connection
                Dim cmd As SqlCommand
                Dim startTick As Long = DateTime.Now.Ticks

                Try

                    ' ----------------------------------------------------------------------
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(cn.ConnectionError)

                    cmd = New SqlCommand
                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteExchangeRateDate)
                    cmd.CommandText = returnValue.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    cmd.ExecuteNonQuery()

                    ' Post a customer cache expiry message to the backplane for both this processes cache and the web servers cache (if this Is the windows client)
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteExchangeRateDate)

                    ' Reached only after the procedure ran and, outside the web process, the
                    ' cross-process expiry message was saved.
                    returnValue.Finalise(successMessage, startTick)

                Catch dbEx As SqlException
                    ' Just assign the *dbEx* to success (rather than *return value*) reflecting failure
                    returnValue.Finalise(errorMessage:=successMessage, startTick:=startTick, sqlException:=dbEx)

                Catch ex As System.Exception
                    ' Just assign the *ex* to success (rather than *return value*) reflecting failure
                    returnValue.Finalise(errorMessage:=successMessage, startTick:=startTick, ex:=ex)

                Finally
                    ' Runs in Finally, so related cache is expired whether or not the delete
                    ' succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                End Try

                Return returnValue

                ' ======================
            Finally
                ' ======================
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class
End Namespace
