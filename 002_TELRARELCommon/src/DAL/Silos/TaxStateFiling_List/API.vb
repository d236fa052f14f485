Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Threading
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxStateFiling_List
#Disable Warning IDE1006
  ''' <summary>
  ''' Returns TaxStateFiling_List rows for a tax return from usp_GetTaxStateFiling_List. It first
  ''' reuses an unexpired cached entry with a matching TaxReturnID.
  ''' </summary>
  Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' BlockingCollection allows concurrent TryTake and Add; Get adds an entry only after a fill
    ''' that did not throw.
    ''' </summary>
    Private _CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheItemList() As BlockingCollection(Of CacheItem)
      Set(value As BlockingCollection(Of CacheItem))
        _CacheItemList = value
      End Set
      Get
        Return _CacheItemList
      End Get
    End Property
    Private _CacheName As String = "TaxStateFiling_List"
    Friend Property CacheName() As String
      Set(value As String)
        _CacheName = value
      End Set
      Get
        Return _CacheName
      End Get
    End Property
    ''' <summary>
    ''' True only when exactly one entry has this CacheItemID; zero matches or duplicates both give
    ''' False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property
    ' allow null for the Task Team ;)
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem
      ' Starts empty; if no cached entry matches, MasterData stays Nothing, which triggers the
      ' database query below.
      Dim cacheItem As New CacheItem(TaxReturnID)
      cacheItem.ProcName = "usp_GetTaxStateFiling_List"
      cacheItem.RootName = "TaxStateFiling_List"
      cacheItem.RootDisplayName = "TaxStateFiling_List"
      Dim errMessage As String = Nothing
      ' Set before the cache lookup, so every call counts as activity whether or not it reaches
      ' the database.
      TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
      Try
        ' Purges expired entries. Each of the original Count items is taken once and re-added only
        ' if its ExpiryDateTime is still in the future, so expired ones are dropped.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next
        ' we don't need to lock the collection with a sychronize lock as the blocking collection class handles concurrency
        For Each item In CacheItemList.OrderByDescending(Function(itm) itm.ExpiryDateTime)
          If item.IsMaxRows Then ' if previous query returned max possible rows then need to remember that next time and requery the database
            If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              cacheItem = item
              Exit For
            End If
          Else
            If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              cacheItem = item
              Exit For
            End If
          End If
        Next
        ' MasterData Nothing means no cached entry matched, because matched entries always carry a
        ' table.
        If cacheItem.MasterData Is Nothing Then
          cacheItem.CacheItemID = DateTime.Now.Ticks
          cacheItem.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxStateFiling_List)
          cacheItem.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxStateFiling_List)
          cacheItem.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxStateFiling_List)
          Dim sqlConnection As New Framework.Connection()
          Dim sqlCommand As SqlCommand
          Dim sqlDataAdapter As New SqlDataAdapter
          Dim sqlDataTable As New DataTable
          Dim start As Long = DateTime.Now.Ticks
          cacheItem.Parameters = cacheItem.SQLParameters
          Try
            TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            If Not sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(sqlConnection.ConnectionError)
            End If
            sqlCommand = New SqlCommand With {
              .Connection = sqlConnection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheItem.QueryTimeout,
              .CommandText = cacheItem.ProcName
            }
            sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            sqlDataAdapter.SelectCommand = sqlCommand
            sqlDataTable.BeginLoadData()
            sqlDataAdapter.Fill(sqlDataTable)
            sqlDataTable.EndLoadData()
            ' More rows than MaxRows flags the entry and truncates it; for example, MaxRows 500
            ' with 501 rows keeps the first 500. If MaxRows is Nothing the test is not True and
            ' nothing is cut.
            If sqlDataTable.Rows.Count > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              sqlDataTable = sqlDataTable.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
            End If
            cacheItem.MasterData = sqlDataTable
            ' Added to the cache before Finalise runs, so a filled entry is cached before its
            ' outcome is recorded.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(errMessage, start, Nothing, Nothing, Nothing, False)
          Catch ex1 As SqlException
            ' SqlException and other exceptions go to separate Finalise arguments. A failure
            ' before the Add keeps the entry out of the cache.
            cacheItem.Finalise(errMessage, start, Nothing, Nothing, ex1, False)
          Catch ex2 As Exception
            cacheItem.Finalise(errMessage, start, Nothing, ex2, Nothing, False)
          Finally
            If sqlConnection IsNot Nothing Then
              sqlConnection.CloseConn()
            End If
            sqlConnection.Dispose()
            sqlDataAdapter.Dispose()
          End Try
          ' A failed fetch is returned as is, for the caller to inspect, and skips the IsMaxRows
          ' handler.
          If Not cacheItem.Success Then
            Return cacheItem
          End If
        End If
        If cacheItem.IsMaxRows Then
          ' Runs for fresh and cached truncated results alike, so the handler hears about each
          ' call that returns one.
          TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If
        Return cacheItem
      Finally
        ' Runs on every exit path, including cache hits where the hourglass was never shown.
        TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function
  End Class
#Enable Warning IDE1006
End Namespace
