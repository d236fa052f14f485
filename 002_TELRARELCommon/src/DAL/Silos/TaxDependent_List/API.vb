' Serves TaxDependent_List data through an in-memory cache held in a BlockingCollection for each
' API instance. Get first drops expired items, then looks for a cached item whose TaxReturnID
' matches. Only on a miss does it call usp_GetTaxDependent_List with the credentials given to the
' constructor. It then caps the rows at the configured MaxRows, adds the item to the cache and
' records the outcome through Finalise. RENNONOR's activity time, hourglass and max-rows callbacks
' are raised along the way.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxDependent_List
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel

Namespace DAL.Silos.TaxDependent_List
Public Class API

#Region "Properties"
    Private ReadOnly _appDbCredentials As AppDbCredentials ' the API needs to know which APPID it is connecting to

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of TaxDependent_List.CacheItem)
    Friend Property CacheName As String = "TaxDependent_List"

    ''' <summary>
    ''' True only when exactly one cached item carries this CacheItemID; no match, or two items
    ''' sharing the same tick value, both give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Dim tmpItem As IEnumerable(Of TaxDependent_List.CacheItem)
            tmpItem = From item In CacheItemList Where item.CacheItemID = id
            Return tmpItem.Count = 1
        End Get
    End Property

#End Region

#Region "Constructor"
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Public Methods"
    Public Function [Get](ByVal Optional TaxReturnID As System.Nullable(Of Integer) = Nothing) As TaxDependent_List.CacheItem
        ' The matching cached item, if one is found, replaces this one; this item carries the proc
        ' and table names used when a fetch is needed.
        Dim cacheHit As CacheItem = New CacheItem(TaxReturnID)
        cacheHit.ProcName = "usp_GetTaxDependent_List"
        cacheHit.RootName = "TaxDependent_List" ' table name
        cacheHit.RootDisplayName = "TaxDependent_List" ' for error messaging

        Dim UserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now


        Try
            ' clean out expired items
            For n = 1 To CacheItemList.Count
                Dim taken As TaxDependent_List.CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' retrieve from cache
            For Each item In From cItem In CacheItemList Order By cItem.ExpiryDateTime Descending
                If item.IsMaxRows Then
                    ' matching maxrows data must not override non-maxrows data
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        cacheHit = item
                        Exit For
                    End If

                Else
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        cacheHit = item
                        Exit For
                    End If
                End If
            Next

            ' go get data when null
            If cacheHit.MasterData Is Nothing Then
                ' The tick count at fetch time becomes the id that CacheExists looks up.
                cacheHit.CacheItemID = Date.Now.Ticks
                cacheHit.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDependent_List)
                cacheHit.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDependent_List)
                cacheHit.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDependent_List)

                Dim SQLConnection As Connection = New Connection()

                Dim dataCommand As SqlCommand
                Dim dataAdapter As SqlDataAdapter = New SqlDataAdapter()
                Dim dataTable As DataTable = New DataTable()
                Dim queryStarted As Long = Date.Now.Ticks
                cacheHit.Parameters = cacheHit.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open is turned into an exception so that the general Catch below
                    ' records ConnectionError through Finalise.
                    If SQLConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(SQLConnection.ConnectionError)
                    End If


                    dataCommand = New SqlCommand() With {
                        .Connection = SQLConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheHit.QueryTimeout,
                        .CommandText = cacheHit.ProcName
                    }
                    dataCommand.Parameters.AddRange(cacheHit.SQLParameters.ToArray)
                    dataAdapter.SelectCommand = dataCommand
                    dataTable.BeginLoadData()
                    dataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    Dim recordCount As Integer = dataTable.Rows.Count
                    Dim maxItems As Integer? = cacheHit.MaxRows
                    ' For example, MaxRows 500 with 620 rows returned keeps the first 500 rows and
                    ' sets IsMaxRows; with no MaxRows value, all rows are kept.
                    If maxItems.HasValue AndAlso (recordCount > maxItems.GetValueOrDefault()) Then
                        cacheHit.IsMaxRows = True
                        dataTable = dataTable.AsEnumerable().Take(maxItems).CopyToDataTable()
                    End If

                    cacheHit.MasterData = dataTable
                    ' The item is cached before Finalise so that later calls with the same
                    ' TaxReturnID can reuse it.
                    CacheItemList.Add(cacheHit)

                    cacheHit.Finalise(UserName, queryStarted)

                Catch ex As SqlException
                    ' A SqlException goes into Finalise's fifth argument and any other exception
                    ' into its fourth, so the two kinds are recorded separately.
                    cacheHit.Finalise(UserName, queryStarted, , , ex)

                Catch ex As Exception
                    cacheHit.Finalise(UserName, queryStarted, , ex)

                Finally
                    ' This runs on success and failure alike, so the connection and adapter are
                    ' released even when Fill throws.
                    If Not SQLConnection Is Nothing Then
                        SQLConnection.CloseConn()
                    End If

                    SQLConnection.Dispose()
                    dataAdapter.Dispose()

                End Try

                ' A failed fetch is returned as it is, skipping the max-rows notification.
                If Not cacheHit.Success Then Return cacheHit

            End If

            ' notify historical whether cached data reached the max rows
            If cacheHit.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheHit)
            End If

            Return cacheHit

        Finally
            ' Hides the hourglass on every exit, including cache hits where it was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class
End Namespace
