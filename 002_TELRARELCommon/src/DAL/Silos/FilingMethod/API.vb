' Serves filing method rows from the parameterless usp_GetFilingMethod procedure through an
' in-memory cache held by each API instance. Get drops expired entries. If any entry remains, it
' returns the one with the latest expiry as it is. Otherwise it queries the database, trims the
' result to the configured row limit, then caches and finalises the new item. Unlike the
' FileSubType API, there is no row security check, no user lookup and no filtering step.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.FilingMethod
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Cache Helpers"
  ''' <summary>
  ''' Shared by all Get calls on this instance and cleared of expired entries at the start of each
  ''' call.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "FilingMethod"

  ''' <summary>
  ''' True only when exactly one entry carries the given ID.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get]() As CacheItem

    Dim resultItem As New CacheItem
    resultItem.ProcName = "usp_GetFilingMethod"
    resultItem.RootName = "FilingMethod"
    resultItem.RootDisplayName = "FilingMethod"

    ' Never set here, so every Finalise call gets Nothing for the user name.
    Dim compositeUserName As String = Nothing

    RENNONOR.LastActivityDateTime = Date.Now

    Try

      ' Takes each item once and adds back only unexpired ones, so expired entries drop out.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      ' With no keys to match, the first entry in newest-expiry order is the hit.
      For Each itm In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
        resultItem = itm
        Exit For
      Next

      If resultItem.MasterData IsNot Nothing Then

      Else

        ' Creation ticks serve as the entry ID.
        resultItem.CacheItemID = Date.Now.Ticks
        resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetFilingMethod)
        resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetFilingMethod)
        resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetFilingMethod)

        Dim Connection As New Framework.Connection
        Dim SqlCommand As SqlClient.SqlCommand
        Dim SqlDataAdapter As New SqlClient.SqlDataAdapter
        Dim DataTable As New DataTable
        Dim DataReaderTimer As Long = Date.Now.Ticks

        resultItem.Parameters = resultItem.SQLParameters

        Try
          RENNONOR.ShowDALHourGlass?.Invoke()

          ' A failed open becomes an exception so the Catch below records the connection error.
          If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(Connection.ConnectionError)
          End If

          SqlCommand = New SqlClient.SqlCommand With {.Connection = Connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = resultItem.QueryTimeout, .CommandText = resultItem.ProcName}
          SqlCommand.Parameters.AddRange(resultItem.SQLParameters.ToArray)
          SqlDataAdapter.SelectCommand = SqlCommand

          DataTable.BeginLoadData()
          SqlDataAdapter.Fill(DataTable)
          DataTable.EndLoadData()

          Dim RowsCount As Integer = DataTable.Rows.Count
          ' There is no trimming when MaxRows is Nothing; over the limit, the first MaxRows rows
          ' are kept and IsMaxRows is set.
          If RowsCount > resultItem.MaxRows Then
            resultItem.IsMaxRows = True
            DataTable = DataTable.AsEnumerable.Take(resultItem.MaxRows.Value).CopyToDataTable
          End If

          resultItem.MasterData = DataTable

          ' Only successful fetches are cached.
          CacheItemList.Add(resultItem)
          resultItem.Finalise(compositeUserName, DataReaderTimer, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlClient.SqlException
          resultItem.Finalise(compositeUserName, DataReaderTimer, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          resultItem.Finalise(compositeUserName, DataReaderTimer, Nothing, ex, Nothing, False)
        Finally
          If Connection IsNot Nothing Then Connection.CloseConn()
          Connection.Dispose()
          SqlDataAdapter.Dispose()
        End Try

        ' A failed fetch returns the item with its error details.
        If Not resultItem.Success Then Return resultItem

      End If

      If resultItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)

      ' The returned item is the instance held in the cache, so a caller's changes to its
      ' MasterData are seen by later calls until it expires.
      Return resultItem

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class
End Namespace
