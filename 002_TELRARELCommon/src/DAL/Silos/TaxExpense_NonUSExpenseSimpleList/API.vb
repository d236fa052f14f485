' Cache-backed fetch of the non-US expense list by TaxReturnID, with row security keyed by WebUID.
' When row security is on, Get refuses a call that has no WebUID. A supplied WebUID is resolved to
' a composite user name, which is passed to Finalise as the proxy address. The cache lookup,
' expiry pruning, fetch, row cap and error capture follow the same sequence as the other silos.
' The cache key ignores WebUID, so one cached table serves every user, and each call returns a
' per-user copy made by ApplyLinq instead of the cached item itself.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports C = TELRAREL.Common
Imports D = TELRAREL.Common.DAL
Imports F = TELRAREL.Common.DAL.Framework
Imports H = TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxExpense_NonUSExpenseSimpleList
Public Class API
    Private ReadOnly _appDbCredentials As F.AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "TaxExpense_NonUSExpenseSimpleList"

    Public Sub New(ByVal appDbCredentials As F.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached item has this ID; zero or duplicate matches give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' WebUID scopes only the returned rows; cache lookups still match on TaxReturnID alone.
    ''' </summary>
    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, _
                           Optional ByVal WebUID As Integer? = Nothing) As CacheItem

        Dim MyCacheItem = New CacheItem(TaxReturnID)
        MyCacheItem.ProcName = "usp_GetTaxExpense_NonUSExpenseSimpleList"
        MyCacheItem.RootName = "TaxExpense_NonUSExpenseSimpleList"
        MyCacheItem.RootDisplayName = "TaxExpense_NonUSExpenseSimpleList"

        Dim ProxyEmailAddress As String = Nothing
        H.RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' With row security on and no WebUID, the item is finalised with its last flag set and
            ' returned without data, before the cache or database is touched.
            If H.RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                MyCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return MyCacheItem

            ElseIf WebUID IsNot Nothing Then
                ' The user lookup must succeed before any data is served; if it fails, its error
                ' message is copied onto the returned item.
                Dim CacheItemDBUser = H.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not CacheItemDBUser.Success Then
                    MyCacheItem.Finalise(ProxyEmailAddress, Nothing, CacheItemDBUser.ExtendedErrorMessage, Nothing, Nothing)
                    Return MyCacheItem
                Else
                    ' Relies on a successful lookup having at least one row, because the first row
                    ' is read without checking.
                    ProxyEmailAddress = CacheItemDBUser.Data.Rows(0).Field(Of String)(D.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If
            End If

            ' One pass over the starting Count takes each item out and puts back only the
            ' unexpired ones.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' The newest item with a matching TaxReturnID wins, and non-matching IsMaxRows items
            ' are skipped.
            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                If item.IsMaxRows Then
                    If H.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        MyCacheItem = item
                        Exit For
                    Else
                        Continue For
                    End If
                ElseIf H.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    MyCacheItem = item
                    Exit For
                End If
            Next

            ' Runs only on a cache miss; the ID comes from the current ticks and the timeout,
            ' expiry and row cap come from per-procedure settings.
            If MyCacheItem.MasterData Is Nothing Then
                MyCacheItem.CacheItemID = DateTime.Now.Ticks
                MyCacheItem.QueryTimeout = H.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxExpense_NonUSExpenseSimpleList)
                MyCacheItem.CacheExpiryMins = H.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxExpense_NonUSExpenseSimpleList)
                MyCacheItem.MaxRows = H.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxExpense_NonUSExpenseSimpleList)

                Dim DbConn = New F.Connection
                Dim SqlCmd As SqlCommand
                Dim SqlDataAdapt = New SqlDataAdapter
                Dim DatTab = New DataTable
                Dim Start As Long = DateTime.Now.Ticks
                MyCacheItem.Parameters = MyCacheItem.SQLParameters

                Try
                    H.RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not DbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _
                                           _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(DbConn.ConnectionError)
                    End If

                    SqlCmd = New SqlCommand With {
                        .Connection = DbConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = MyCacheItem.QueryTimeout,
                        .CommandText = MyCacheItem.ProcName
                    }
                    SqlCmd.Parameters.AddRange(MyCacheItem.SQLParameters.ToArray)

                    SqlDataAdapt.SelectCommand = SqlCmd
                    DatTab.BeginLoadData()
                    SqlDataAdapt.Fill(DatTab)
                    DatTab.EndLoadData()

                    ' For example, MaxRows 200 with 250 rows keeps the first 200 and sets
                    ' IsMaxRows; a MaxRows of Nothing makes the test Nothing, so no trimming is
                    ' done.
                    If DatTab.Rows.Count > MyCacheItem.MaxRows Then
                        MyCacheItem.IsMaxRows = True
                        DatTab = DatTab.AsEnumerable.Take(MyCacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    MyCacheItem.MasterData = DatTab
                    ' The cached table is the unfiltered result, and per-user filtering happens
                    ' later in ApplyLinq.
                    CacheItemList.Add(MyCacheItem)
                    MyCacheItem.Finalise(ProxyEmailAddress, Start)
                Catch SqlEx As SqlException
                    MyCacheItem.Finalise(ProxyEmailAddress, Start, Nothing, Nothing, SqlEx)
                Catch Ex As Exception
                    MyCacheItem.Finalise(ProxyEmailAddress, Start, Nothing, Ex, Nothing)
                Finally
                    If DbConn IsNot Nothing Then
                        DbConn.CloseConn()
                    End If
                    DbConn.Dispose()
                    SqlDataAdapt.Dispose()
                End Try

                ' Failed items are returned as they are, without row filtering.
                If Not MyCacheItem.Success Then
                    Return MyCacheItem
                End If
            End If

            If MyCacheItem.IsMaxRows Then
                H.RENNONOR.HandleDALIsMaxRows?.Invoke(MyCacheItem)
            End If

            ' Callers get a filtered copy, so the shared cached table is not handed out directly.
            Return MyCacheItem.ApplyLinq(WebUID)
        Finally
            H.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
