' Serves TaxCreditStatus rows from an in-memory cache held by each API instance, and calls
' usp_GetTaxCreditStatus only on a miss. Get drops expired entries, then looks, newest expiry
' first, for an entry that can answer the requested TaxCreditStatusID. When none can, it fills a
' new DataTable capped at MaxRows and caches it. Each result is a fresh CacheItem built by
' ApplyLinq, which narrows the cached rows to the requested ID. There is no WebUID or row-security
' step, so SQLUserName stays Nothing throughout.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Enumerations
Imports TELRAREL.Common.DAL.Silos

Namespace DAL.Silos.TaxCreditStatus

Public Class API
    'APPDB Cache
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxCreditStatus"
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' This is the default property, so api(id) reads it. It is True only when exactly one cached
    ''' entry has that CacheItemID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
    'Return a cache item from the relevant silo based on the Linq parameters. Create a new cache item if Ticks = Nothing.
    Public Function [Get](Optional TaxCreditStatusID As Integer? = Nothing) As CacheItem

        Dim currentItem As New CacheItem(TaxCreditStatusID) With {.ProcName = "usp_" & "GetTaxCreditStatus", .RootName = "TaxCreditStatus", .RootDisplayName = "TaxCreditStatus"}
        Dim SQLUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now()

        Try

            ' Each entry is taken once, and expired entries are not put back.
            For n = 1 To Me.CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now() Then Me.CacheItemList.Add(taken)
            Next

            'DS need to order the CacheItems with most recent first, else the generic code will fetch the oldest from cache. Useful for Realtime data.
            For Each item As CacheItem In Me.CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' A truncated entry is missing rows, so it only serves a request for the identical
                ' ID.
                If item.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(item.TaxCreditStatusID, TaxCreditStatusID) Then
                        Continue For
                    Else
                        currentItem = item
                        Exit For
                    End If
                Else
                    ' A complete entry loaded with no ID holds every status, so it can answer any
                    ' request and ApplyLinq narrows it later. Example: with a cached full list, a
                    ' request for 4 reuses that entry without a query.
                    If Not item.TaxCreditStatusID.HasValue OrElse GeneralHelpers.ExactMatch(item.TaxCreditStatusID, TaxCreditStatusID) Then
                        currentItem = item
                        Exit For
                    End If
                End If
            Next

            ' A new CacheItem has no MasterData, so Nothing means no cached entry qualified.
            If currentItem.MasterData Is Nothing Then 'DS not found in cache
                currentItem.CacheItemID = DateTime.Now().Ticks
                currentItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(SprocEnums.usp_GetTaxCreditStatus)
                currentItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(SprocEnums.usp_GetTaxCreditStatus)
                currentItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(SprocEnums.usp_GetTaxCreditStatus)
                Dim appConnection As New Connection()
                Dim sqlCmd As SqlCommand
                Dim dataAdapter As New SqlDataAdapter()
                Dim dt As New DataTable()
                Dim performanceTimer As Long = Date.Now.Ticks

                currentItem.Parameters = currentItem.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not appConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(appConnection.ConnectionError)
                    Else
                        sqlCmd = New SqlCommand() With {.Connection = appConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = currentItem.QueryTimeout, .CommandText = currentItem.ProcName}
                        sqlCmd.Parameters.AddRange(currentItem.SQLParameters.ToArray())
                        dataAdapter.SelectCommand = sqlCmd
                        dt.BeginLoadData()
                        dataAdapter.Fill(dt)
                        dt.EndLoadData()
                        ' Example: with MaxRows 200 and 250 rows returned, IsMaxRows is set and
                        ' only the first 200 rows are kept.
                        If dt.Rows.Count > currentItem.MaxRows Then
                            currentItem.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(currentItem.MaxRows).CopyToDataTable()
                        End If
                        currentItem.MasterData = dt
                        ' Added before Finalise, and only when the fill completed without
                        ' throwing.
                        CacheItemList.Add(currentItem)
                        currentItem.Finalise(SQLUserName, performanceTimer, Nothing, Nothing, Nothing, False)
                    End If
                Catch sqlEx As SqlException
                    currentItem.Finalise(SQLUserName, performanceTimer, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    currentItem.Finalise(SQLUserName, performanceTimer, Nothing, ex, Nothing, False)
                Finally
                    appConnection?.CloseConn()
                    appConnection.Dispose()
                    dataAdapter.Dispose()
                End Try
                ' Failures skip ApplyLinq and return the item as Finalise left it.
                If Not currentItem.Success Then Return currentItem
            End If

            If currentItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(currentItem)

            ' The requested ID becomes the filter value, which is what lets a reused full-list
            ' entry return just one status.
            Return currentItem.ApplyLinq(TaxCreditStatusID)

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class

Public Class CacheExpiry
End Class

Public Class CacheItem
    Inherits Framework.CacheItem
    ''' <summary>
    ''' Serves as the stored procedure input, the cache match key and the row filter in ApplyLinq.
    ''' </summary>
    Public Property [TaxCreditStatusID] As Integer?
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                ParameterHelper.CreateParameter("TaxCreditStatusID", SqlDbType.Int, ParameterDirection.Input, Me.TaxCreditStatusID)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()

    End Sub
    Public Sub New([TaxCreditStatusID] As Integer?)
        Me.TaxCreditStatusID = TaxCreditStatusID
    End Sub
    ''' <summary>
    ''' The result's TaxCreditStatusID is set from the argument, not from Me, so a full-list entry
    ''' can be filtered down to one status.
    ''' </summary>
    Public Overloads Function ApplyLinq(ByVal TaxCreditStatusID As Integer?) As CacheItem
        'Return a copy of the MasterData (stored in cache) with Linq filters applied i.e. usp_GetXXX_SimpleList @Yr = 2015, @CreditorID = 26 has already run from the DB.
        Dim LinqedData As IEnumerable(Of DataRow)
        Dim LinqedCacheItem As New CacheItem(Me.TaxCreditStatusID) With {.TaxCreditStatusID = TaxCreditStatusID,
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
            }
        ' LinqParameters wraps the single entry from SQLParameters, so this is the branch that
        ' runs.
        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            Try
                LinqedData = Me.MasterData _
                    .AsEnumerable _
                    .Where(Function(row As DataRow)
                               ' A Nothing ID keeps every row. Otherwise a row must equal the ID,
                               ' and a row with a null TAXCREDITSTATUSID compares to Nothing,
                               ' which If treats as False, so that row is dropped. Example: a
                               ' request for 4 against rows 2, 4, 4 keeps two rows.
                               If LinqedCacheItem.TaxCreditStatusID Is Nothing OrElse
                               row.Field(Of Integer?)(TaxCreditStatus.Fields.TAXCREDITSTATUSID) = LinqedCacheItem.TaxCreditStatusID Then
                                   Return True
                               Else
                                   Return False
                               End If
                           End Function) _
                    .Select(Function(row As DataRow) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for TaxCreditStatus", ex)
            End Try
            If Not LinqedData Is Nothing AndAlso LinqedData.Count > 0 Then
                LinqedCacheItem.MasterData = LinqedData.CopyToDataTable
            Else
                ' If nothing matches, the caller gets the same columns with zero rows instead of
                ' an error from CopyToDataTable.
                LinqedCacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            LinqedCacheItem.MasterData = Me.MasterData.Copy
        End If

        Return LinqedCacheItem
    End Function
End Class


''' <summary>
''' Column names used to read values from MasterData rows, including the column that ApplyLinq
''' filters on.
''' </summary>
Public Module Fields
    Public TAXCREDITSTATUSID As String = "TAXCREDITSTATUSID"
    Public TAXCREDITSTATUSNAME As String = "TAXCREDITSTATUSNAME"
End Module

End Namespace
