Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxTrip_List
''' <summary>
''' Loads trips per TaxReturnID, keeps them in memory until ExpiryDateTime, and filters each
''' returned copy by the caller's row security.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxTrip_List"

    ''' <summary>
    ''' True only when exactly one cached item carries this id.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
        Dim result = New CacheItem(TaxReturnID)
        result.ProcName = "usp_GetTaxTrip_List"
        result.RootName = "TaxTrip_List"
        result.RootDisplayName = "TaxTrip_List"
        Dim compositeUserName As String = Nothing

        ' Activity time is stamped on every call, including calls that return early.
        TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' With row security on, a call without WebUID returns a successful item with no data,
            ' and the database is not queried.
            If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                result.Finalise(success:=True)
                Return result
            Else
                If WebUID.HasValue Then
                    'The purpose here is to easily get the CompositeUserName from the WebUID so that cache monitors can correctly display_codegen
                    Dim dbUserResults As Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If dbUserResults.Success Then
                        ' Only the first row of the user lookup is read. The name is used solely
                        ' for reporting through Finalise.
                        compositeUserName = dbUserResults.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    Else
                        result.Finalise(compositeUserName, , dbUserResults.ExtendedErrorMessage, , , success:=False)
                        Return result
                    End If
                End If
            End If

            'remove any expired items
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'first attempt to retrieve from cache
            'as there may be multiple cacheitems for this combination of parameters
            'we take the most recent one that satisifies the measure i.e. toe more historical data may exist in the more recent item
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Both branches match on TaxReturnID alone, so IsMaxRows does not change the
                ' choice. The match with the latest expiry wins.
                If cachedItem.IsMaxRows Then
                    If ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        result = cachedItem
                        Exit For
                    End If
                Else
                    If ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        result = cachedItem
                        Exit For
                    End If
                End If
            Next

            ' No data means no cache hit. The new item takes the current ticks as its id.
            If result.MasterData Is Nothing Then
                result.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry and row limit are all read with the same key for this list.
                result.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxTrip_List)
                result.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxTrip_List)
                result.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxTrip_List)

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim dataAdapter As New SqlDataAdapter
                Dim dt As New DataTable

                Dim startTime = DateTime.Now.Ticks

                ' Records what was sent, for reporting.
                result.Parameters = result.SQLParameters

                Try
                    TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception so it reaches the general catch and is
                    ' reported through Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                    }

                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                    dataAdapter.SelectCommand = cmd
                    ' Suspends notifications and constraint checks while Fill loads the rows.
                    dt.BeginLoadData()
                    dataAdapter.Fill(dt)
                    dt.EndLoadData()

                    Dim rows As Integer = dt.Rows.Count

                    ' With MaxRows 500 and 620 rows returned, the first 500 are kept and the item
                    ' is flagged. If MaxRows is Nothing, the comparison is not True and nothing is
                    ' trimmed.
                    If rows > result.MaxRows Then
                        result.IsMaxRows = True  'because there is only one call for this method we need to indicate that the resultant dataset has more rows than specified in max rows validation
                        dt = dt.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable
                    End If

                    result.MasterData = dt

                    'add the resultant data to the CacheItemList
                    CacheItemList.Add(result)

                    ' The cached item and the returned item are the same instance.
                    result.Finalise(compositeUserName, startTime)

                Catch ex As SqlException
                    ' SQL errors and other errors go to separate Finalise arguments so they are
                    ' reported apart.
                    result.Finalise(compositeUserName, startTime, , , ex)
                Catch ex As Exception
                    result.Finalise(compositeUserName, startTime, , ex)
                Finally
                    ' Runs on success and on failure.
                    conn?.CloseConn()
                    conn.Dispose()
                    dataAdapter.Dispose()
                End Try

                ' A failed load is returned without filtering.
                If Not result.Success Then Return result
            End If

            ' Also raised on cache hits, because IsMaxRows is stored on the cached item.
            If result.IsMaxRows Then TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)

            'Second linq to provide the filtering options but without further hits to the database
            'Every time an item is called linq will be used to filter the main dataset - Exception to the rule is for queries that cannot implement automatic filtering due to missing field hence there will be no associated parameters
            Return result.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit, including the early returns.
            TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function


End Class
End Namespace
