' Fetches the simple US dividend list for a tax return through a stored procedure, using the same
' expiry purge, newest-first cache lookup, row cap and cache add as the full list, plus row
' security. When RENNONOR.IsRowSecurity is on, a WebUID is required. A given WebUID is checked
' through DBUser_DALSecurity, and its composite user name becomes the source passed to Finalise.
' The cache holds unfiltered tables shared by all users, and each successful result goes through
' ApplyLinq, which hands back a copy filtered to that user's allowed clients.
Imports Microsoft.Data

Namespace DAL.Silos.TaxDividend_USSimpleList
    Public Class API
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Tables kept here are never filtered per user; the filtering happens on the copy that
        ''' ApplyLinq returns.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxDividend_USSimpleList"
        ''' <summary>
        ''' True only when exactly one cached item carries this CacheItemID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) _
                                               item.CacheItemID = id
                                     ).Count = 1
            End Get
        End Property
        ''' <summary>
        ''' WebUID takes no part in the cache match or the SQL parameters; it only drives the
        ''' security checks and the ApplyLinq filter.
        ''' </summary>
        Function [Get](Optional TaxReturnID As Integer? = Nothing,
                       Optional WebUID As Integer? = Nothing) As DAL.Silos.TaxDividend_USSimpleList.CacheItem
            Dim resultCacheItem As New CacheItem(TaxReturnID)
            '
            resultCacheItem.ProcName = "usp_GetTaxDividend_USSimpleList"
            resultCacheItem.RootName = "TaxDividend_USSimpleList"
            resultCacheItem.RootDisplayName = "TaxDividend_USSimpleList"
            '
            Dim FromSource As String = Nothing
            '
            Helpers.RENNONOR.LastActivityDateTime = DateTime.Now()
            '
            Try
                ' Checked before the cache is touched, so with row security on no data is returned
                ' without a user.
                If Helpers.RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                    ' Row security is on but no user was given, so return an error.
                    resultCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return resultCacheItem
                End If
                If WebUID IsNot Nothing Then
                    ' A failed user lookup returns its extended error message through Finalise
                    ' before any cache or database work.
                    Dim UserResult As Framework.CacheItem = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not UserResult.Success Then
                        resultCacheItem.Finalise(FromSource, Nothing, UserResult.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return resultCacheItem
                    Else
                        ' The user's composite name from the first row is recorded as the source
                        ' on every Finalise below.
                        FromSource = UserResult.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If
                '
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Drops items whose ExpiryDateTime has passed and puts each live one back
                    ' once.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next
                ' Only TaxReturnID decides a match, so different users share one cached entry.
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
                    ' Cache miss: the tick count becomes the ID that CacheExists looks up.
                    resultCacheItem.CacheItemID = DateTime.Now.Ticks()
                    resultCacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDividend_USSimpleList)
                    resultCacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDividend_USSimpleList)
                    resultCacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDividend_USSimpleList)
                    '
                    Dim clsConn As New DAL.Framework.Connection
                    Dim sqlCmd As SqlClient.SqlCommand
                    Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
                    Dim sqlDataTable As New DataTable
                    Dim QueryStartTicks As Long = DateTime.Now.Ticks()
                    resultCacheItem.Parameters = resultCacheItem.SQLParameters
                    '
                    Try
                        Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        '
                        If Not clsConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' Passed to the general Catch, which records it through Finalise.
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
                        ' With MaxRows 200 and 350 rows returned, IsMaxRows is set and the first
                        ' 200 rows are kept; a Nothing MaxRows applies no cap.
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
                        ' The item is added to the cache only after Fill succeeds, so failed
                        ' queries are never cached.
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
                    ' A failure returns the unfiltered item without calling ApplyLinq or the
                    ' capped-result callback.
                    If Not resultCacheItem.Success Then
                        Return resultCacheItem
                    End If
                End If
                '
                If resultCacheItem.IsMaxRows Then
                    ' Runs before ApplyLinq, so the callback sees the cached, unfiltered item
                    ' rather than the copy returned after it.
                    Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(resultCacheItem)
                End If
                '
                Return resultCacheItem.ApplyLinq(WebUID)
                '
            Finally
                ' Hides the indicator on every return path, including the early security returns.
                Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
