' Serves TaxDependent_SimpleList data from a per-instance cache in the same way as the
' TaxDependent_List API, with a WebUID step added. When RENNONOR.IsRowSecurity is on, Get refuses
' to run without a WebUID, and a given WebUID is resolved to a user name that Finalise records.
' Expired items are then dropped, the cache is matched on TaxReturnID alone, and misses are
' fetched from usp_GetTaxDependent_SimpleList and capped at MaxRows. Every successful result is
' passed through ApplyLinq with the WebUID before it is returned.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos.TaxDependent_SimpleList
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel

Namespace DAL.Silos.TaxDependent_SimpleList
Public Class API

#Region "Properties"
    Private ReadOnly _appDbCredentials As AppDbCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of TaxDependent_SimpleList.CacheItem)
    Friend Property CacheName As String = "TaxDependent_SimpleList"

    ''' <summary>
    ''' True only when exactly one cached item has that CacheItemID.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Dim tmpItem As IEnumerable(Of TaxDependent_SimpleList.CacheItem)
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
    Public Function [Get](ByVal Optional TaxReturnID As System.Nullable(Of Integer) = Nothing, ByVal Optional WebUID As Integer? = Nothing) As TaxDependent_SimpleList.CacheItem
        ' The matching cached item, if one is found, replaces this one; this item carries the proc
        ' and table names used when a fetch is needed.
        Dim cacheHit As CacheItem = New CacheItem(TaxReturnID)
        cacheHit.ProcName = "usp_GetTaxDependent_SimpleList"
        cacheHit.RootName = "TaxDependent_SimpleList" ' table name
        cacheHit.RootDisplayName = "TaxDependent_SimpleList" ' for error messaging

        Dim UserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            ' Without a WebUID under row security, the item is finalised with the sixth argument
            ' True and returned before any cache lookup or query.
            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
                ' return invalid cacheItem to force an abort if not cached
                cacheHit.Finalise(, , , , , True)
                Return cacheHit ' return invalid cache and let cache handler fetch data if not cached
            Else
                ' obtain Username for the provided WebUID
                If WebUID.HasValue Then
                    ' The DBUser_DALSecurity lookup must succeed. On failure, its
                    ' ExtendedErrorMessage is recorded on this item and the item is returned; on
                    ' success, the first row's COMPOSITEUSERNAME becomes the user name.
                    Dim User As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not User.Success Then
                        cacheHit.Finalise(UserName, , User.ExtendedErrorMessage)
                        Return cacheHit
                    Else
                        UserName = User.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                    End If
                End If

                ' clean out expired items
                For n = 1 To CacheItemList.Count
                    Dim taken As TaxDependent_SimpleList.CacheItem = Nothing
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
                    ' The tick count at fetch time becomes the id that CacheExists checks.
                    cacheHit.CacheItemID = Date.Now.Ticks
                    cacheHit.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDependent_SimpleList)
                    cacheHit.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDependent_SimpleList)
                    cacheHit.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDependent_SimpleList)

                    Dim SQLConnection As Connection = New Connection()

                    Dim dataCommand As SqlCommand
                    Dim dataAdapter As SqlDataAdapter = New SqlDataAdapter()
                    Dim dataTable As DataTable = New DataTable()
                    Dim queryStarted As Long = Date.Now.Ticks
                    cacheHit.Parameters = cacheHit.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception, so the general Catch records
                        ' ConnectionError through Finalise.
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
                        ' For example, MaxRows 100 with 150 rows returned keeps rows 1 to 100 and
                        ' sets IsMaxRows; with no MaxRows value, all 150 rows are kept.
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
                        ' A SqlException fills Finalise's fifth argument and any other exception
                        ' its fourth.
                        cacheHit.Finalise(UserName, queryStarted, , , ex)

                    Catch ex As Exception
                        cacheHit.Finalise(UserName, queryStarted, , ex)

                    Finally
                        ' This runs whether or not Fill succeeded, so the connection and adapter
                        ' are always released.
                        If Not SQLConnection Is Nothing Then
                            SQLConnection.CloseConn()
                        End If

                        SQLConnection.Dispose()
                        dataAdapter.Dispose()

                    End Try

                    ' don't run the Linq Extension EVER if data retrieval failed
                    If Not cacheHit.Success Then Return cacheHit

                End If

                ' notify historical whether cached data reached the max rows
                If cacheHit.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheHit)
                End If

                ' returned Linq filtered data
                Return cacheHit.ApplyLinq(WebUID)

            End If

        Finally
            ' Hides the hourglass on every exit, including the early returns for row security and
            ' a failed user lookup.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function
#End Region

End Class
End Namespace
