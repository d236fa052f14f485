' Serves the TaxHousehold_CodeGen stored-procedure result through an in-memory cache of CacheItem
' objects shared by all calls on one API instance. Get first drops expired items, then reuses the
' cached item with the latest expiry whose TaxReturnID matches. Only when nothing matches does it
' run the procedure, trim the rows to the configured maximum and cache the result. Each successful
' path ends with ApplyLinq's filtered copy, so the spouse and taxpayer flags never change what is
' cached. The hourglass hide hook runs on every exit through the outer Finally.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxHousehold_CodeGen
  Public Class [API]

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe store shared by every Get call on this instance.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

    ''' <summary>The cache key (for remote cache management)</summary>
    Friend Property CacheName As String = "TaxHousehold_CodeGen"

    ''' <summary>Checks if this item exists in the saved data</summary>
    ''' <param name="id">The identity value(s)</param>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this ID; IDs come from Now.Ticks when an item
        ' is queried.
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Gets a TaxHousehold_CodeGen
    ''' </summary>
    ''' <param name="TaxReturnID">The TaxReturnID  (only send if you want to restrict rows to a specific TaxReturnID)</param>
    Public Function [Get](ByVal Optional TaxReturnID As Integer? = Nothing, ByVal Optional IsAllSpouse As Boolean = Nothing, ByVal Optional IsAllTaxPayer As Boolean = Nothing) As CacheItem
      ' Starts as a data-less item keyed by TaxReturnID; it is replaced by a cached item if one
      ' matches, otherwise it is filled from the database.
      Dim result As New CacheItem(TaxReturnID)
      result.ProcName = "usp_GetTaxHousehold_CodeGen"
      result.RootName = "TaxHousehold_CodeGen"
      result.RootDisplayName = "TaxHousehold_CodeGen"
      Dim message As String = Nothing

      Common.Helpers.RENNONOR.LastActivityDateTime = Now

      Try
        'remove expired items from the cache
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          ' Each round takes one item and re-adds it only if unexpired; with the collection's
          ' default queue order, Count rounds visit each item present at the start.
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
        Next

        'look for a matching item in the cache
        For Each cachedItem As CacheItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
          If cachedItem.IsMaxRows Then
            If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
              result = cachedItem
              Exit For
            End If
          ElseIf GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
            result = cachedItem
            Exit For
          End If
        Next

        ' No cached item supplied data, so the procedure is run with a timeout, expiry and row
        ' limit read for this procedure.
        If result.MasterData Is Nothing Then
          result.CacheItemID = Now.Ticks
          result.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxHousehold_CodeGen)
          result.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxHousehold_CodeGen)
          result.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxHousehold_CodeGen)

          Dim connection As New Connection
          Dim command As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim table As New DataTable
          Dim startTicks As Long = Now.Ticks

          result.Parameters = result.SQLParameters

          Try
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New System.Exception(connection.ConnectionError)
            End If

            command = New SqlCommand With {
              .Connection = connection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = result.QueryTimeout,
              .CommandText = result.ProcName
            }
            command.Parameters.AddRange(result.SQLParameters.ToArray)
            adapter.SelectCommand = command

            table.BeginLoadData()
            adapter.Fill(table)
            table.EndLoadData()

            ' MaxRows caps what is cached: for example, MaxRows 500 and 750 returned rows keeps
            ' the first 500 and sets IsMaxRows; a Nothing MaxRows makes the comparison Nothing,
            ' read as False, so nothing is cut.
            If table.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              table = table.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
            End If

            result.MasterData = table
            ' Cached before Finalise, with IsMaxRows already set, so later calls with the same
            ' TaxReturnID can reuse it.
            CacheItemList.Add(result)
            result.Finalise(message, startTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlException
            ' Database errors and other errors go to different Finalise arguments; neither is
            ' rethrown from here.
            result.Finalise(message, startTicks, Nothing, Nothing, ex, False)
          Catch ex As System.Exception
            result.Finalise(message, startTicks, Nothing, ex, Nothing, False)
          Finally
            If connection IsNot Nothing Then
              connection.CloseConn()
            End If
            connection.Dispose()
            adapter.Dispose()
          End Try

          ' On failure the unfiltered item is returned as Finalise left it, skipping the max-rows
          ' hook and ApplyLinq.
          If Not result.Success Then
            Return result
          End If
        End If

        If result.IsMaxRows Then
          Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
        End If

        ' The optional Boolean defaults of Nothing mean False, so by default neither the spouse
        ' nor the taxpayer filter applies.
        Return result.ApplyLinq(IsAllSpouse, IsAllTaxPayer)
      Finally
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class
End Namespace
