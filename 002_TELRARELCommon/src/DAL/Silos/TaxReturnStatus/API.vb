' Loads the tax return status table through a stored procedure and keeps the results in a
' thread-safe list of cache items that lives as long as this API instance. Get first drops expired
' items and reuses the one whose expiry is latest. If none remains, it queries the database, trims
' the rows to the configured limit, stores the new item and finalises it with any error. Hooks on
' RENNONOR show and hide a busy indicator and report when the row limit was hit. CacheExists tells
' whether one cached item carries a given id.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturnStatus
    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region "Properties"
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturnStatus"

        ''' <summary>
        ''' Returns True only when exactly one item matches, so both no match and duplicate ids give
        ''' False.
        ''' </summary>
        Public Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim oCount = (From item In CacheItemList Where item.CacheItemID = id).Count
                Return oCount = 1
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Get"
        Public Function [Get]() As CacheItem
            Dim oCacheItem As New CacheItem
            oCacheItem.ProcName = "usp_GetTaxReturnStatus"
            oCacheItem.RootName = "TaxReturnStatus"
            oCacheItem.RootDisplayName = "TaxReturnStatus"
            Dim oErrorMessage As String = Nothing
            ' Records activity before the cache check, so a cache hit also counts as activity.
            RENNONOR.LastActivityDateTime = Date.Now
            Try

                ' The count is read once at the start, and the default queue ordering takes items
                ' from the front and re-adds them at the back. Each item is therefore checked
                ' once, and only unexpired items go back.
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Takes the item with the latest expiry; if the list is empty, oCacheItem stays
                ' the new item above with no MasterData, which triggers the load.
                For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
                    oCacheItem = item
                    Exit For
                Next

                If oCacheItem.MasterData Is Nothing Then
#Region "Get MasterData"
                    ' Ticks at load time act as the id that CacheExists looks up.
                    oCacheItem.CacheItemID = Date.Now.Ticks
                    oCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturnStatus)
                    oCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturnStatus)
                    oCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturnStatus)

                    Dim oConnection As New Framework.Connection
                    Dim sqlComm As SqlCommand
                    Dim sqlDa As New SqlDataAdapter
                    Dim oDataTable = New DataTable()
                    Dim oStartTicks As Long = Date.Now.Ticks

                    ' The status procedure takes no inputs, so this is an empty list.
                    oCacheItem.Parameters = oCacheItem.SQLParameters

                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(oConnection.ConnectionError)
                        End If
                        sqlComm = New SqlCommand() With {
                            .Connection = oConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = oCacheItem.QueryTimeout,
                            .CommandText = oCacheItem.ProcName
                           }
                        sqlComm.Parameters.AddRange(oCacheItem.SQLParameters.ToArray)
                        sqlDa.SelectCommand = sqlComm

                        oDataTable.BeginLoadData()
                        sqlDa.Fill(oDataTable)
                        oDataTable.EndLoadData()

                        Dim oRowCount = oDataTable.Rows.Count
                        ' For example, with MaxRows 500 and 650 rows returned, only the first 500
                        ' are kept and IsMaxRows is set.
                        If oCacheItem.MaxRows IsNot Nothing AndAlso oRowCount > oCacheItem.MaxRows Then
                            oCacheItem.IsMaxRows = True
                            oDataTable = oDataTable.AsEnumerable.Take(oCacheItem.MaxRows.Value).CopyToDataTable
                        End If
                        oCacheItem.MasterData = oDataTable
                        ' The item enters the cache only after a successful fill; if an exception
                        ' is thrown, it never reaches the list and the next call queries again.
                        CacheItemList.Add(oCacheItem)
                        ' SQL errors and other errors go to different argument positions of
                        ' Finalise, and a clean load passes Nothing for both.
                        oCacheItem.Finalise(oErrorMessage, oStartTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        oCacheItem.Finalise(oErrorMessage, oStartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        oCacheItem.Finalise(oErrorMessage, oStartTicks, Nothing, ex, Nothing, False)
                    Finally
                        oConnection?.CloseConn()
                        oConnection.Dispose()
                        sqlDa.Dispose()
                    End Try
#End Region

                    If oCacheItem.Success = False Then          'we got an error - return this cache item so the caller can display the error
                        Return oCacheItem
                    End If
                End If

                ' A reused item keeps its flag, so the handler fires again on each cache hit for a
                ' truncated table.
                If oCacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(oCacheItem)
                End If

                Return oCacheItem
            Finally
                ' Runs on every exit, including cache hits where the show hook was never invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
#End Region

    End Class
End Namespace
