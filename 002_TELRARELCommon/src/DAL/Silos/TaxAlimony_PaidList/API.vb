Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.TaxAlimony_PaidList
''' <summary>
''' Loads the paid alimony list for one tax return through usp_GetTaxAlimony_PaidList and caches one
''' table per TaxReturnID.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxAlimony_PaidList"

    ''' <summary>
    ''' True only when exactly one cached item has this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem

        Const Caller As String = NameOf([Get])
        ' *** declare any header level variables used ***
        Dim cr As New CacheItem(TaxReturnID)

        ' *** Mandatory property ***
        ' *** set the DAL stored procedure for the resultset and the name of the entity ***
        cr.ProcName = "usp_GetTaxAlimony_PaidList"
        ' *** Mandatory. This must be unique for each resultset ***
        cr.RootName = "TaxAlimony_PaidList"
        ' *** Mandatory ***
        cr.RootDisplayName = "TaxAlimony_PaidList"

        Dim ErrString As String = Nothing

        ' *** set activity datetime for session timeout purposes ***
        RENNONOR.LastActivityDateTime = Date.Now

        ' Purge expired items, then reuse a cached table with the same TaxReturnID, trying entries
        ' that expire later first.
        Try
            ' *** Remove all expired items from cache while we are here ***
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' *** check if this dataset is in the cache ***
            For Each _cacheitem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' *** Mandatory
                '   *** We need to ensure MaxRows values match
                '   *** We use an exact match value function with each mandatory property to test this ***
                ' *** If MaxRows = true then additionally the Timeout, CacheExpiryMins and MaxRows properties must also match ***
                If _cacheitem.IsMaxRows Then
                    ' A trimmed table is reused as it is. TaxReturnID is the only key.
                    If ExactMatch(_cacheitem.TaxReturnID, TaxReturnID) Then
                        cr = _cacheitem : Exit For
                    Else
                        Continue For
                    End If
                End If

                ' *** The remaining properties MUST match ***
                If ExactMatch(_cacheitem.TaxReturnID, [TaxReturnID]) Then cr = _cacheitem : Exit For
            Next

            '   *** Check if we actually got any data ***
            If cr.MasterData Is Nothing Then
                ' *** Mandatory
                cr.CacheItemID = Date.Now.Ticks

                ' *** Mandatory ***
                cr.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxAlimony_PaidList)
                ' *** Mandatory ***
                cr.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxAlimony_PaidList)
                ' *** Mandatory. Can be set to nothing for no maximum ***
                cr.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxAlimony_PaidList)

                ' *** start of GetData() function ***
                Dim SQLConnection As New Framework.Connection
                Dim SQLCommand As SqlCommand
                Dim SQLDataAdapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim ElapsedStopWatch As Long = Date.Now.Ticks
                ' *** Mandatory ***
                cr.Parameters = cr.SQLParameters

                ' Any failure finalises the item without caching it, so the next call tries the
                ' database again.
                Try
                    ' *** standard code here ***
                    ShowDALHourGlass?.Invoke()

                    ' A failed open is raised as an exception so it takes the same finalising
                    ' path.
                    If Not SQLConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(SQLConnection.ConnectionError)
                    End If
                    SQLCommand = New SqlCommand() With {.Connection = SQLConnection.Conn, .CommandType = CommandType.StoredProcedure,
                                                        .CommandTimeout = cr.QueryTimeout,
                                                        .CommandText = cr.ProcName}
                    ' *** mandatory to support caching ***
                    SQLCommand.Parameters.AddRange(cr.SQLParameters.ToArray)
                    SQLDataAdapter.SelectCommand = SQLCommand

                    ' Load with constraint checks suspended. Afterwards, rows beyond MaxRows are
                    ' dropped: MaxRows 200 with 250 rows keeps 200 and sets IsMaxRows. A null
                    ' MaxRows trims nothing.
                    dt.BeginLoadData()
                    SQLDataAdapter.Fill(dt)
                    dt.EndLoadData()
                    ' *** test for maxrows, if required, if we hit the limit the set warning flag
                    If dt.Rows.Count > cr.MaxRows Then
                        ' *** 1) handle maxrows
                        cr.IsMaxRows = True
                        ' *** 2) trim datarows to maxrows
                        dt = dt.AsEnumerable.Take(cr.MaxRows.Value).CopyToDataTable
                    End If

                    ' *** mandatory ***
                    cr.MasterData = dt

                    ' *** general code ***
                    CacheItemList.Add(cr)

                    ' *** remember to exit gracefully ***
                    cr.Finalise(ErrString, ElapsedStopWatch)

                Catch sx As SqlException
                    ' *** preserve the state by finalising the cache item ***
                    cr.Finalise(ErrString, ElapsedStopWatch, sx:=sx)
                Catch ex As Exception
                    cr.Finalise(ErrString, ElapsedStopWatch, ex:=ex)
                Finally
                    ' Close before Dispose, on success and failure alike.
                    SQLConnection?.CloseConn()
                    SQLConnection.Dispose()
                    SQLDataAdapter.Dispose()
                End Try

                ' *** GetData resultset error handling ***
                If Not cr.Success Then Return cr

            Else
                ' *** return the dataset from the cache ***
            End If

            '   *** For all ***
            If cr.IsMaxRows Then HandleDALIsMaxRows?.Invoke(cr)

            ' Returns the cached instance itself, not a copy. Changes to its MasterData are seen
            ' by later callers until it expires.
            Return cr
        Finally
            ' Hides the hourglass on every exit, including cache hits where it was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
