' Serves TaxHomeHistory_List results from an in-memory cache kept per API instance, falling back
' to the usp_GetTaxHomeHistory_List stored procedure. Each Get first drops expired items from
' CacheItemList, then reuses a cached item whose TaxReturnID matches. Otherwise it loads rows with
' the credentials given to the constructor, caps them at the configured row limit, adds the new
' item to the cache and finalises it. Callbacks on RENNONOR surround the load and fire when the
' row limit was hit.
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxHomeHistory_List

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials


    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxHomeHistory_List"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; none or duplicates give False.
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

      Dim result = New CacheItem(TaxReturnID)
      result.ProcName = "usp_GetTaxHomeHistory_List"
      result.RootName = "TaxHomeHistory_List"
      result.RootDisplayName = "TaxHomeHistory_List"
      Dim ownerName As String = Nothing

      RENNONOR.LastActivityDateTime = Now

      Try

        ' The loop bound is read once, so each item present at the start is taken and re-added at
        ' most once, and only unexpired items go back.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
        Next
        ' Latest expiry comes first, so the freshest matching item wins; a truncated item is
        ' reused only on an ExactMatch of TaxReturnID and is otherwise skipped.
        For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          If existingItem.IsMaxRows Then
            If ExactMatch(existingItem.TaxReturnID, TaxReturnID) Then
              result = existingItem
              Exit For
            Else
              Continue For
            End If
          End If
          If ExactMatch(existingItem.TaxReturnID, TaxReturnID) Then
            result = existingItem
            Exit For
          End If
        Next
        ' MasterData still being Nothing means no cached item was picked, so the data is fetched.
        If result.MasterData Is Nothing Then
          ' The load time in ticks becomes the item's ID, which CacheExists checks.
          result.CacheItemID = Now.Ticks()
          result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxHomeHistory_List)
          result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxHomeHistory_List)
          result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxHomeHistory_List)
          Dim connection As Connection = New Connection
          Dim command As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim rawDataTable As New DataTable
          Dim startTicks As Long = DateTime.Now.Ticks()
          ' Reading SQLParameters again below builds a separate list for the command rather than
          ' reusing this one.
          result.Parameters = result.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()
            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(connection.ConnectionError)
            End If
            command = New SqlClient.SqlCommand
            command.Connection = connection.Conn
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = result.QueryTimeout
            command.CommandText = result.ProcName
            command.Parameters.AddRange(result.SQLParameters.ToArray())
            da.SelectCommand = command
            rawDataTable.BeginLoadData()
            da.Fill(rawDataTable)
            rawDataTable.EndLoadData()
            ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set and only the
            ' first 500 rows are kept.
            If rawDataTable.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              rawDataTable = rawDataTable.AsEnumerable().Take(result.MaxRows).CopyToDataTable
            End If
            result.MasterData = rawDataTable
            CacheItemList.Add(result)
            result.Finalise(ownerName, startTicks, Nothing, Nothing, Nothing, False)
          Catch ex2 As SqlClient.SqlException
            result.Finalise(ownerName, startTicks, Nothing, Nothing, ex2, False)
            ' Errors are recorded by Finalise instead of propagating, and the Success check below
            ' returns them to the caller.
            Exit Try
          Catch ex As Exception
            result.Finalise(ownerName, startTicks, Nothing, ex, Nothing, False)
            Exit Try
          Finally
            connection?.CloseConn()
            connection.Dispose()
            da.Dispose()
          End Try
          If Not result.Success Then
            Return result
          End If
        End If
        If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
        Return result
      Finally
        ' Runs on every exit, including cache hits where the hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
