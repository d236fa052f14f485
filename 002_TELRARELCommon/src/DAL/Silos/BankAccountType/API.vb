' Serves bank account type rows from an in-memory cache and runs usp_GetBankAccountType only when
' no usable cached item exists. Get applies row security, resolves the web user's composite name,
' drops expired items, then either reuses the newest matching item or loads, truncates and caches
' a new one. A successful call returns ApplyLinq's filtered copy, never the cached item itself.
' The cache belongs to the API instance, so only calls on the same instance share it.
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.BankAccountType
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Shared by every Get on this instance. BlockingCollection allows concurrent Take and Add.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "BankAccountType"
    ''' <summary>
    ''' True only when exactly one cached item has the ID. No match and duplicates both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public Function [Get](Optional BankAccountTypeID As Integer? = Nothing ,Optional WebUID As Integer? = Nothing) As CacheItem
        Dim ci As New CacheItem(BankAccountTypeID)

        ci.ProcName = "usp_GetBankAccountType"
        ci.RootName = "BankAccountType"
        ci.RootDisplayName = "BankAccountType"

        Dim CompositeUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            If RENNONOR.IsRowSecurity Then
                If Not WebUID.HasValue Then
                    ' Under row security, a call without a web user is refused before any cache
                    ' lookup, and the Finally below still runs.
                    ci.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True) 'Dont give access
                    Return ci
                End If
            End If

            If WebUID.HasValue Then
                Dim dbUserDal As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not dbUserDal.Success Then
                    ci.Finalise(CompositeUserName, Nothing, dbUserDal.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return ci
                End If

                ' Only the first row is read. An empty user table throws here, and because this
                ' Try has no Catch, the exception reaches the caller.
                CompositeUserName = dbUserDal.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' The bound is read once, and each item is taken once and re-added only if it is
            ' unexpired. For example, 3 items with 1 expired leave 2 after 3 takes.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
            Next

            ' The latest expiry comes first, so the most recently loaded match wins.
            For Each item In (From cachedItem In CacheItemList.OrderByDescending(Function(c) c.ExpiryDateTime))
                If item.IsMaxRows Then 'Get the latest version that matches the parameter value as a constraint is placed on the query which may truncate the results (there may be more results than what this version holds in cache)
                    If Not GeneralHelpers.ExactMatch(item.BankAccountTypeID, BankAccountTypeID) Then
                        Continue For
                    End If
                    ci = item
                    Exit For
                Else
                    ' An untruncated item loaded with no ID holds every row, so it can serve any
                    ' request that ApplyLinq then filters.
                    If Not item.BankAccountTypeID.HasValue OrElse GeneralHelpers.ExactMatch(item.BankAccountTypeID, BankAccountTypeID) Then
                        ci = item
                        Exit For
                    End If
                End If
            Next

            ' A cached item always has MasterData set before it is added, so Nothing here means
            ' the fresh item must be loaded.
            If ci.MasterData Is Nothing Then
                ' The tick count becomes the ID that CacheExists looks up.
                ci.CacheItemID = Date.Now.Ticks
                ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBankAccountType)
                ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBankAccountType)
                ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBankAccountType)

                Dim conn As New Framework.Connection
                Dim sqlComm As Microsoft.Data.SqlClient.SqlCommand
                Dim sqlDa As New Microsoft.Data.SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim LongStart As Long = Date.Now.Ticks
                ci.Parameters = ci.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke
                    'Get data into dt if not available in cache
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    sqlComm = New Microsoft.Data.SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
                    sqlComm.Parameters.AddRange(ci.SQLParameters.ToArray)
                    sqlDa.SelectCommand = sqlComm
                    ' BeginLoadData suspends notifications, index maintenance and constraint
                    ' checks while Fill runs.
                    dt.BeginLoadData()
                    sqlDa.Fill(dt)
                    dt.EndLoadData()

                    'Set RowCount - Takes nothing into account of parameters
                    Dim RecCount As Integer = dt.Rows.Count

                    ' MaxRows is nullable, and when it is Nothing the comparison is Nothing, so no
                    ' truncation happens. For example, 1200 rows with MaxRows 1000 keep the first
                    ' 1000 and set IsMaxRows.
                    If RecCount > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(ci.MaxRows.Value).CopyToDataTable
                    End If

                    ci.MasterData = dt

                    ' The cached item holds the rows returned for its ID, before any in-memory
                    ' filtering.
                    CacheItemList.Add(ci)

                    ci.Finalise(CompositeUserName, LongStart, Nothing, Nothing, Nothing, False)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    ' SQL errors and other failures, including a failed connection, go into
                    ' separate Finalise arguments.
                    ci.Finalise(CompositeUserName, LongStart, Nothing, Nothing, ex, False)

                Catch e As Exception
                    ci.Finalise(CompositeUserName, LongStart, Nothing, e, Nothing, False)

                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    sqlDa.Dispose()
                End Try

                ' A failed load returns the unfiltered item and skips the max-rows handler.
                If Not ci.Success Then Return ci
            End If

            If ci.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
            Return ci.ApplyLinq(BankAccountTypeID)
        Finally
            ' Runs on every exit, including early returns where ShowDALHourGlass was never
            ' invoked.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
End Class
End Namespace
