' Loads the simplified non-US tax dividend list for a tax return, using the same
' cache-then-database flow as the full list, and adds per-user row security. When row security is
' on, Get requires a WebUID and resolves it to a user name for logging. After the cached or loaded
' item is found, Get hands it to ApplyLinq, which returns a filtered copy. The cache is keyed on
' TaxReturnID only, so one unfiltered item serves all users and each call gets its own copy.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.TaxDividend_NonUSSimpleList
Public Class API

#Region "Declarations"
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
#End Region

#Region "Constructors"
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        MyBase.New()
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Items keep the unfiltered rows from the procedure; per-user filtering happens only on the
    ''' copies ApplyLinq returns.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of TaxDividend_NonUSSimpleList.CacheItem) = New BlockingCollection(Of TaxDividend_NonUSSimpleList.CacheItem)
    Friend Property CacheName As String = "TaxDividend_NonUSSimpleList"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one held item has this ID; zero or several matches give
            ' False.
            Return CacheItemList.Where(Function(item As TaxDividend_NonUSSimpleList.CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' WebUID takes no part in the cache match; it only gates access, names the user and drives
    ''' filtering in ApplyLinq.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As TaxDividend_NonUSSimpleList.CacheItem

        Dim currentCacheItem As New TaxDividend_NonUSSimpleList.CacheItem(TaxReturnID)
        currentCacheItem.ProcName = "usp_GetTaxDividend_NonUSSimpleList"
        currentCacheItem.RootName = "TaxDividend_NonUSSimpleList"
        currentCacheItem.RootDisplayName = "TaxDividend_NonUSSimpleList"
        Dim user As String = Nothing

        'Executes the get...
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            'Checks if the access requires row security...
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' With row security on, a call without WebUID is finished with Finalise's last
                ' flag set and returned before any cache or database work; the outer Finally still
                ' hides the hourglass.
                currentCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return currentCacheItem
            End If

            'Gets the current user...
            If WebUID.HasValue Then
                Dim userSecurity = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                ' A failed security lookup ends the call, with its ExtendedErrorMessage recorded
                ' on the item.
                If Not userSecurity.Success Then currentCacheItem.Finalise(user, Nothing, userSecurity.ExtendedErrorMessage, Nothing, Nothing, False) : Return currentCacheItem
                ' Reads COMPOSITEUSERNAME from the first row; user stays Nothing when no WebUID is
                ' given and is passed to Finalise for logging.
                user = userSecurity.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            'Refreshes the cache item data...
            For n = 1 To CacheItemList.Count
                Dim taken As TaxDividend_NonUSSimpleList.CacheItem = Nothing
                ' The backing ConcurrentQueue makes TryTake take from the front and Add append to
                ' the back, so Count rounds visit each item once and drop the expired ones.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'Gets a reference to the cache item...
            For Each item In CacheItemList.OrderByDescending(Function(cacheItem As TaxDividend_NonUSSimpleList.CacheItem) cacheItem.ExpiryDateTime)

                'Checks if the cache is populated with max rows...
                If item.IsMaxRows Then
                    ' Latest expiry first, so the most recent load for a TaxReturnID is used
                    ' whether or not it was truncated.
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        currentCacheItem = item
                        Exit For
                    Else
                        Continue For
                    End If
                End If

                'Checks if the cache is populated with all rows...
                If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    currentCacheItem = item
                    Exit For
                End If
            Next

            'Checks if the item is not already in the cache...
            If currentCacheItem.MasterData Is Nothing Then 'Item doesn't exist...

                'Populates the cache item object...
                currentCacheItem.CacheItemID = DateTime.Now.Ticks
                ' CacheItemID above comes from the current ticks; timeout, cache lifetime and row
                ' cap are read for this procedure on each miss.
                currentCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDividend_NonUSSimpleList)
                currentCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDividend_NonUSSimpleList)
                currentCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDividend_NonUSSimpleList)
                Dim connection As New Framework.Connection
                Dim command As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dataTable As New DataTable
                Dim debugStartTicks As Long = DateTime.Now.Ticks

                'Gets the parameters...
                currentCacheItem.Parameters = currentCacheItem.SQLParameters

                'Gets the data...
                Try

                    'Pops the hourglass...
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    'Opens the connection...
                    If Not connection.OpenConn(_appDbCredentials.Server, _
                                               _appDbCredentials.Database, _
                                               _appDbCredentials.UserName, _
                                               _appDbCredentials.Password) Then
                        ' A failed open becomes an exception, so the general Catch records
                        ' ConnectionError.
                        Throw New Exception(connection.ConnectionError)
                    End If

                    'Gets the command...
                    command = New SqlCommand With {.Connection = connection.Conn,
                                                   .CommandType = CommandType.StoredProcedure,
                                                   .CommandTimeout = currentCacheItem.QueryTimeout,
                                                   .CommandText = currentCacheItem.ProcName}
                    ' SQLParameters is rebuilt on each read, so the command gets a list separate
                    ' from the one stored in Parameters.
                    command.Parameters.AddRange(currentCacheItem.SQLParameters.ToArray)

                    'Execute the command...
                    adapter.SelectCommand = command
                    dataTable.BeginLoadData()
                    adapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    'Checks for max rows returned...
                    If dataTable.Rows.Count > currentCacheItem.MaxRows Then
                        ' With MaxRows 1000 and 1200 rows returned, IsMaxRows is set and the first
                        ' 1000 rows are kept; a MaxRows with no value never trims.
                        currentCacheItem.IsMaxRows = True
                        dataTable = (From row As DataRow In dataTable.AsEnumerable Take currentCacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    'Caches the return values...
                    currentCacheItem.MasterData = dataTable
                    ' Cached before any row filtering, so later calls from other users start from
                    ' the full result.
                    CacheItemList.Add(currentCacheItem)

                    'Logs the data retrieval...
                    currentCacheItem.Finalise(user, debugStartTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException

                    'Logs the data retrieval exception...
                    currentCacheItem.Finalise(user, debugStartTicks, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    'Logs the data retrieval exception...
                    currentCacheItem.Finalise(user, debugStartTicks, Nothing, ex, Nothing, False)

                Finally

                    'Release the resources...
                    If Not connection Is Nothing Then connection.CloseConn()
                    ' Runs in Finally, so both are released on success and on failure.
                    connection.Dispose()
                    adapter.Dispose()

                End Try

                'Handles failure...
                If currentCacheItem.Success = False Then Return currentCacheItem

            End If

            'Checks for max rows returned...
            If currentCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(currentCacheItem)

            'Returns the cache item...
            Return currentCacheItem.ApplyLinq(WebUID)

        Finally

            ' Runs on every exit, including the early returns for row security and cache hits.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function
#End Region

End Class
End Namespace
