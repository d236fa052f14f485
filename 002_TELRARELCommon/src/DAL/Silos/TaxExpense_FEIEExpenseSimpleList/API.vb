' Serves the FEIE expense simple list for a tax return from an in-memory cache and reads it from a
' stored procedure on a miss. Get drops expired entries and looks for a cached item with a
' matching TaxReturnID. If none is found, it fetches the rows, truncates them to the configured
' limit and caches the full result. Cache hits and successful fetches both end in ApplyLinq, which
' returns a copy filtered for the caller's WebUID, so one cached entry serves all users.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxExpense_FEIEExpenseSimpleList
Public Class API

#Region " Variables "

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

#Region " Properties "

    Friend Property CacheItemList As New BlockingCollection(Of Silos.TaxExpense_FEIEExpenseSimpleList.CacheItem)
    Friend Property CacheName As String = "TaxExpense_FEIEExpenseSimpleList"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; none or duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
    End Property

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Functions "

    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
        ' Serves first as the lookup key. If no cached item matches, its MasterData stays Nothing,
        ' and this same object is filled and cached.
        Dim _CacheItem As New CacheItem(TaxReturnID)
        _CacheItem.ProcName = "usp_GetTaxExpense_FEIEExpenseSimpleList"
        _CacheItem.RootName = "TaxExpense_FEIEExpenseSimpleList"
        _CacheItem.RootDisplayName = "TaxExpense_FEIEExpenseSimpleList"

        Dim CompositeUsername As String = Nothing

        RENNONOR.LastActivityDateTime = Now

        Try
            ' Check to see if access is allowed here
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                _CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return _CacheItem
            End If

            ' Get these for Logging
            If WebUID.HasValue Then
                Dim CacheItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not CacheItem.Success Then
                    _CacheItem.Finalise(CompositeUsername, Nothing, CacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return _CacheItem
                Else
                    CompositeUsername = CacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            ' Kill off the expired stuff
            For n = 1 To Me.CacheItemList.Count
                Dim taken As Silos.TaxExpense_FEIEExpenseSimpleList.CacheItem = Nothing
                If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then Me.CacheItemList.Add(taken)
            Next

            ' Now look for something to return from the cache
            For Each item As Silos.TaxExpense_FEIEExpenseSimpleList.CacheItem In (From i In Me.CacheItemList Order By i.ExpiryDateTime Descending)
                If item.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        Continue For
                    End If
                    _CacheItem = item
                    Exit For
                ElseIf GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    _CacheItem = item
                    Exit For
                End If
            Next

            ' We didn't have one - or it's expired
            If _CacheItem.MasterData Is Nothing Then
                ' Looks like it's not cached 

                _CacheItem.CacheItemID = Now.Ticks
                _CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxExpense_FEIEExpenseSimpleList)
                _CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxExpense_FEIEExpenseSimpleList)
                _CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxExpense_FEIEExpenseSimpleList)

                Dim cn As New Framework.Connection ' Always a new connection for reading
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim StartTime As Long = Now.Ticks

                _CacheItem.Parameters = _CacheItem.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke

                    ' Get the data into the DataTable using the appropriate DataAdapter
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = _CacheItem.QueryTimeout, .CommandText = _CacheItem.ProcName}
                    ' SQLParameters builds new SqlParameter objects on each read, and an
                    ' SqlParameter can belong to only one command's collection, so the list stored
                    ' in Parameters is not reused here.
                    cmd.Parameters.AddRange(_CacheItem.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Example: MaxRows 500 with 620 rows returned keeps the first 500 and sets
                    ' IsMaxRows. This triggers HandleDALIsMaxRows now and on later cache hits.
                    If dt.Rows.Count > _CacheItem.MaxRows Then
                        _CacheItem.IsMaxRows = True
                        dt = (From row In dt Take _CacheItem.MaxRows).CopyToDataTable
                    End If

                    _CacheItem.MasterData = dt
                    ' The full, unfiltered table is cached before Finalise runs; per-user
                    ' filtering happens only in ApplyLinq.
                    Me.CacheItemList.Add(_CacheItem)

                    _CacheItem.Finalise(CompositeUsername, StartTime, Nothing, Nothing, Nothing, False)
                Catch sex As SqlException
                    _CacheItem.Finalise(CompositeUsername, StartTime, Nothing, Nothing, sex, False)
                Catch ex As Exception
                    _CacheItem.Finalise(CompositeUsername, StartTime, Nothing, ex, Nothing, False)
                Finally
                    If Not cn Is Nothing Then
                        cn.CloseConn()
                    End If
                    cn.Dispose()
                    da.Dispose()
                End Try

                ' A failed fetch is returned as it is, carrying the error from Finalise, and skips
                ' the row-limit handler and filtering.
                If Not _CacheItem.Success Then
                    Return _CacheItem
                End If
            End If

            If _CacheItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(_CacheItem)
            End If

            Return _CacheItem.ApplyLinq(WebUID)
        Finally
            ' Runs on every exit from Get, including the early returns.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

#End Region

End Class
End Namespace
