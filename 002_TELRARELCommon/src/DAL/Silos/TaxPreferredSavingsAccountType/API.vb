Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPreferredSavingsAccountType

Public Class API

    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials

    Sub New(appDbCredentials As Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Per-instance cache of fetched results; Get prunes expired entries from it, searches it and
    ''' adds each successful fetch.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxPreferredSavingsAccountType"

    ''' <summary>
    ''' True only if exactly one cached item has this ID; none and duplicates both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Reuses a cached item that covers the requested keys, or runs the stored procedure and caches
    ''' the result, then returns a copy that ApplyLinq filters on the type ID.
    ''' </summary>
    Public Function [Get](Optional TaxPreferredSavingsAccountTypeID As Integer? = Nothing,
                          Optional CountryID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing
                          ) As CacheItem
        Dim _CacheItem As CacheItem
        _CacheItem = New CacheItem(TaxPreferredSavingsAccountTypeID,
                                   CountryID)
        _CacheItem.ProcName = "usp_GetTaxPreferredSavingsAccountType"
        _CacheItem.RootName = "TaxPreferredSavingsAccountType"
        _CacheItem.RootDisplayName = "TaxPreferredSavingsAccountType"

        Dim CompositeUsername As String = Nothing
        ' The activity time is stamped before any check, so even rejected calls update it.
        RENNONOR.LastActivityDateTime = Now
        Try
            ' With row security on and no WebUID, returns an item finalised with the last flag set
            ' and no data, skipping both cache and database.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then 'if its a client, WebUID will have been filled in and must be populated before continuing, but if its admin, WebUID could be null here, as its not up to admin to apply RowSecurity
                _CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return _CacheItem
            End If
            If WebUID.HasValue Then
                ' Fetches the composite username that later Finalise calls record; on failure its
                ' error message is returned.
                Dim _cacheItemWebUID As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID) 'This is to get the client.Username. The sprocs already have the admin side done
                If Not _cacheItemWebUID.Success Then
                    _CacheItem.Finalise(CompositeUsername, Nothing, _cacheItemWebUID.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return _CacheItem
                End If
                CompositeUsername = _cacheItemWebUID.Data.Rows(0).Field(Of String)(Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' The count is read once; each pass takes one item and puts it back only if it has not
            ' yet expired, so expired items drop out.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
            Next
            ' Latest expiry first, so the freshest match is used.
            For Each item In (From _item As CacheItem In CacheItemList
                              Order By _item.ExpiryDateTime Descending)
                ' Truncated items are missing rows, so they serve only an exact match on both
                ' keys.
                If item.IsMaxRows Then
                    If _
                        ExactMatch(item.TaxPreferredSavingsAccountTypeID, TaxPreferredSavingsAccountTypeID) AndAlso
                        ExactMatch(item.CountryID, CountryID) _
                    Then
                        _CacheItem = item
                        Exit For
                    End If
                Else
                    ' A full item cached with no type ID holds every type for that country, and
                    ' ApplyLinq narrows it; CountryID must match exactly because ApplyLinq does
                    ' not filter on it.
                    If _
                        (item.TaxPreferredSavingsAccountTypeID Is Nothing OrElse ExactMatch(item.TaxPreferredSavingsAccountTypeID, TaxPreferredSavingsAccountTypeID)) AndAlso
                        ExactMatch(item.CountryID, CountryID) _
                    Then
                        _CacheItem = item
                        Exit For
                    End If
                End If
            Next
            ' No cached item was chosen, so fresh data is fetched.
            If _CacheItem.MasterData Is Nothing Then

                _CacheItem.CacheItemID = Now.Ticks
                ' Timeout, expiry and row limit are looked up by this procedure's enum entry.
                _CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPreferredSavingsAccountType)
                _CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPreferredSavingsAccountType)
                _CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPreferredSavingsAccountType)

                Dim _connection As Framework.Connection = New Framework.Connection
                Dim _command As SqlCommand
                Dim _adapter As SqlDataAdapter = New SqlDataAdapter
                Dim _table As DataTable = New DataTable

                Dim _start As Long = Now.Ticks

                ' Each read of SQLParameters yields new parameter objects, so the command gets a
                ' set separate from the one stored on the item.
                _CacheItem.Parameters = _CacheItem.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' An open failure becomes an exception, which the general Catch finalises with
                    ' the connection error.
                    If Not _connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(_connection.ConnectionError)
                    End If
                    _command = New SqlCommand With {
                        .Connection = _connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = _CacheItem.QueryTimeout,
                        .CommandText = _CacheItem.ProcName
                    }
                    _command.Parameters.AddRange(_CacheItem.SQLParameters.ToArray)
                    _adapter.SelectCommand = _command
                    _table.BeginLoadData()
                    _adapter.Fill(_table)
                    _table.EndLoadData()

                    Dim rowCount As Integer = _table.Rows.Count
                    ' Truncates to MaxRows and flags the item; e.g. MaxRows 200 and 350 rows leave
                    ' 200 rows with IsMaxRows True. No trimming happens when MaxRows is Nothing.
                    If rowCount > _CacheItem.MaxRows Then
                        _CacheItem.IsMaxRows = True
                        _table = (From dr As DataRow In _table
                                  Take _CacheItem.MaxRows.Value).CopyToDataTable
                    End If
                    _CacheItem.MasterData = _table
                    ' Added only after a successful fill, so errors never enter the cache.
                    CacheItemList.Add(_CacheItem)
                    _CacheItem.Finalise(CompositeUsername, _start, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    _CacheItem.Finalise(CompositeUsername, _start, Nothing, Nothing, ex, False)
                Catch ex2 As Exception
                    _CacheItem.Finalise(CompositeUsername, _start, Nothing, ex2, Nothing, False)
                Finally
                    If _connection IsNot Nothing Then
                        _connection.CloseConn()
                    End If
                    ' The connection and adapter are released whether or not the fetch succeeded.
                    _connection.Dispose()
                    _adapter.Dispose()
                End Try
                ' A failure returns the unfiltered item carrying the error.
                If Not _CacheItem.Success Then
                    Return _CacheItem
                End If
            End If

            If _CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(_CacheItem)
            ' WebUID is not passed on, so ApplyLinq applies no client filtering to these rows.
            Return _CacheItem.ApplyLinq(TaxPreferredSavingsAccountTypeID)
        Finally
            ' Runs on every exit, including the early returns, so the hide callback is invoked
            ' each time.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

End Namespace
