Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxAlimony_CodeGen
''' <summary>
''' Loads one tax return's alimony rows through usp_GetTaxAlimony_CodeGen, caches one table per
''' TaxReturnID, and filters a copy on each call.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxAlimony_CodeGen"

#Region "DAL API Calls"
    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match or a duplicate ID gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Omitted Boolean flags are False and so filter nothing. The flags are not part of the cache
    ''' key.
    ''' </summary>
    Public Function [Get](Optional IsPaid As Boolean = Nothing,
                          Optional IsReceived As Boolean = Nothing,
                          Optional TaxReturnID As Integer? = Nothing,
                          Optional IsActive As Boolean = Nothing,
                          Optional IsNotActive As Boolean = Nothing) As CacheItem

        Const Caller As String = NameOf([Get])
        ' *** declare any header level variables used ***
        Dim cr As New CacheItem(TaxReturnID)

        ' *** Mandatory property ***
        ' *** set the DAL stored procedure for the resultset and the name of the entity ***
        cr.ProcName = "usp_GetTaxAlimony_CodeGen"
        ' *** Mandatory. This must be unique for each resultset ***
        cr.RootName = "TaxAlimony_CodeGen"
        ' *** Mandatory ***
        cr.RootDisplayName = "TaxAlimony_CodeGen"

        Dim ErrString As String = Nothing

        ' *** set activity datetime for session timeout purposes ***
        RENNONOR.LastActivityDateTime = Date.Now

        ' Purge expired items, then look for a cached table with the same TaxReturnID. Entries
        ' that expire later are tried first.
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
                    ' Both branches match on TaxReturnID alone, so a trimmed table is reused as it
                    ' is rather than reloaded.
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
                cr.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxAlimony_CodeGen)
                ' *** Mandatory ***
                cr.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxAlimony_CodeGen)
                ' *** Mandatory. Can be set to nothing for no maximum ***
                cr.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxAlimony_CodeGen)

                ' *** start of GetData() function ***
                Dim SQLConnection As New Framework.Connection
                Dim SQLCommand As SqlCommand
                Dim SQLDataAdapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim ElapsedStopWatch As Long = Date.Now.Ticks
                ' *** Mandatory ***
                cr.Parameters = cr.SQLParameters

                ' The hourglass shown here is hidden by the outer Finally on every exit.
                Try
                    ' *** standard code here ***
                    ShowDALHourGlass?.Invoke()

                    ' A failed open is raised as an exception carrying the connection error, so it
                    ' is finalised like any other failure.
                    If Not SQLConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(SQLConnection.ConnectionError)
                    End If
                    SQLCommand = New SqlCommand() With {.Connection = SQLConnection.Conn, .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cr.QueryTimeout,
                        .CommandText = cr.ProcName}

                    ' *** mandatory to support caching ***
                    SQLCommand.Parameters.AddRange(cr.SQLParameters.ToArray)
                    SQLDataAdapter.SelectCommand = SQLCommand

                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' during Fill. EndLoadData restores them and can throw if loaded rows break a
                    ' constraint.
                    dt.BeginLoadData()
                    SQLDataAdapter.Fill(dt)
                    ' Next, rows beyond MaxRows are dropped and IsMaxRows is set: MaxRows 500 with
                    ' 520 rows keeps the first 500. A null MaxRows makes the comparison not True,
                    ' so nothing is trimmed.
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
                    ' Every failure path finalises without adding the item to the cache, so the
                    ' next call tries the database again.
                    cr.Finalise(ErrString, ElapsedStopWatch, ex:=ex)
                Finally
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

            '   *** Apply any Linq processing here, not necessary with a standard Cache bind, performed on the returned DALResults ***
            Return cr.ApplyLinq(IsPaid, IsReceived, IsActive, IsNotActive)

        Finally
            ' Runs on every exit, including a failed load's early return and a filtering
            ' exception.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

End Class
End Namespace
