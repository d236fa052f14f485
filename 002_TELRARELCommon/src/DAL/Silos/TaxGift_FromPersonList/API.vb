' Serves the TaxGift_FromPersonList stored procedure through an in-memory cache held by each API
' instance. Get first drops expired entries from CacheItemList, then reuses a cached item whose
' TaxReturnID ExactMatch accepts. Only when none is found does it open a connection with the
' constructor's credentials, fill a table, cap it at the configured row limit, add the result to
' the cache and finalise it. The RENNONOR hourglass and max-rows callbacks wrap and follow this
' work.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxGift_FromPersonList
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxGift_FromPersonList"

  ''' <summary>
  ''' True only when exactly one cached item carries this ID; zero or duplicate matches both give
  ''' False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem
    Dim res As New CacheItem(TaxReturnID)
    res.ProcName = "usp_GetTaxGift_FromPersonList"
    res.RootName = "TaxGift_FromPersonList"
    res.RootDisplayName = "TaxGift_FromPersonList"
    Dim UseCacheImmediatelyAfter As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      'Remove all expired cache entries
      For n = 1 To CacheItemList.Count
        ' Each pass takes one item off the queue-ordered collection and re-adds it at the back
        ' only if it expires later than now, so after Count passes every entry has been checked
        ' once and the expired ones are gone.
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next

      'Check if we have already cached this and return it if we have...but return the most recently created first
      For Each cached As CacheItem In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)
        ' Entries trimmed to MaxRows are reused only on a TaxReturnID match and are otherwise
        ' skipped; because the list is ordered by ExpiryDateTime descending, the entry that
        ' expires last wins.
        If cached.IsMaxRows Then
          If ExactMatch(cached.TaxReturnID, TaxReturnID) Then
            res = cached : Exit For
          Else
            Continue For
          End If
        End If
        If ExactMatch(cached.TaxReturnID, TaxReturnID) Then
          res = cached : Exit For
        End If
      Next

      ' MasterData is still empty only when no cached entry was picked, so the database is
      ' queried.
      If res.MasterData Is Nothing Then
        ' The tick count becomes the ID that CacheExists looks up.
        res.CacheItemID = Date.Now.Ticks
        res.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxGift_FromPersonList)
        res.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxGift_FromPersonList)
        res.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxGift_FromPersonList)

        Dim conn As New Connection
        Dim command As SqlCommand
        Dim dataAdapter As New SqlDataAdapter
        Dim dataTable As New DataTable
        Dim startDate As Long = DateTime.Now.Ticks
        res.Parameters = res.SQLParameters

        Try
          RENNONOR.ShowDALHourGlass?.Invoke()

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          Else
            command = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = res.QueryTimeout, .CommandText = res.ProcName}
            command.Parameters.AddRange(res.SQLParameters.ToArray)
            dataAdapter.SelectCommand = command

            dataTable.BeginLoadData()
            dataAdapter.Fill(dataTable)
            dataTable.EndLoadData()

            'Check if max rows has been exceeded and trim the table down if it has
            If dataTable.Rows.Count > res.MaxRows Then
              res.IsMaxRows = True
              ' For example, MaxRows 500 with 620 rows returned keeps the first 500 and flags the
              ' item as truncated.
              dataTable = dataTable.AsEnumerable.Take(res.MaxRows).CopyToDataTable
            End If

            res.MasterData = dataTable
            ' The object added here is the one returned, so it is already cached when Finalise
            ' records the outcome.
            CacheItemList.Add(res)
            res.Finalise(UseCacheImmediatelyAfter, startDate)
          End If
        Catch ex1 As SqlException
          ' SQL errors go to a different Finalise argument slot than other exceptions.
          res.Finalise(UseCacheImmediatelyAfter, startDate, , , ex1)
        Catch ex As Exception
          res.Finalise(UseCacheImmediatelyAfter, startDate, , ex)
        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          dataAdapter.Dispose()
        End Try

        ' A failed query returns straight away and skips the max-rows callback.
        If Not res.Success Then Return res
      End If

      ' Runs for fresh and cached truncated results alike.
      If res.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(res)
      Return res
    Finally
      ' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class
End Namespace
