' Serves the TaxGift_FromPersonSimpleList stored procedure through the same cache and query path
' as the TaxGift_FromPersonList API, with a row-security gate in front and a per-user filter
' behind. When RENNONOR.IsRowSecurity is on, a WebUID is required, and a supplied WebUID is
' checked through DBUser_DALSecurity before any cache or database work. Cache entries are matched
' on TaxReturnID alone and hold unfiltered rows. ApplyLinq then builds each caller's own result
' from the cached item.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxGift_FromPersonSimpleList
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxGift_FromPersonSimpleList"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem
    Dim res As New CacheItem(TaxReturnID)
    res.ProcName = "usp_GetTaxGift_FromPersonSimpleList"
    res.RootName = "TaxGift_FromPersonSimpleList"
    res.RootDisplayName = "TaxGift_FromPersonSimpleList"
    Dim UseCacheImmediatelyAfter As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      ' With row security on, a call without a WebUID is finalised with only the sixth Finalise
      ' argument set and returns without querying or caching.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        res.Finalise(, , , , , True) : Return res
      ElseIf WebUID.HasValue Then
        ' Will come from Webauth. Legit DAL call not linked through to webauth
        Dim rowSecurityResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        ' A failed security lookup passes its ExtendedErrorMessage back through this item without
        ' touching the cache.
        If Not rowSecurityResult.Success Then
          res.Finalise(UseCacheImmediatelyAfter, , rowSecurityResult.ExtendedErrorMessage) : Return res
        Else
          ' The first row's COMPOSITEUSERNAME becomes the first argument of every later Finalise
          ' call in this method.
          UseCacheImmediatelyAfter = rowSecurityResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
      End If

      'Remove all expired cache entries
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next

      'Check if we have already cached this and return it if we have...but return the most recently created first
      For Each cached As CacheItem In CacheItemList.OrderByDescending(Function(item As CacheItem) item.ExpiryDateTime)
        ' WebUID plays no part in matching, so one cached table serves every user who asks for the
        ' same TaxReturnID.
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

      ' Reached only without a cache hit; the table stored below is unfiltered, because filtering
      ' happens later in ApplyLinq.
      If res.MasterData Is Nothing Then
        res.CacheItemID = Date.Now.Ticks
        res.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxGift_FromPersonSimpleList)
        res.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxGift_FromPersonSimpleList)
        res.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxGift_FromPersonSimpleList)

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
              ' For example, MaxRows 200 with 350 rows returned keeps the first 200.
              res.IsMaxRows = True
              dataTable = dataTable.AsEnumerable.Take(res.MaxRows).CopyToDataTable
            End If

            res.MasterData = dataTable
            ' The item is cached before ApplyLinq filters it, so the list keeps every row the
            ' procedure returned, up to MaxRows.
            CacheItemList.Add(res)
            res.Finalise(UseCacheImmediatelyAfter, startDate)
          End If
        Catch ex1 As SqlException
          res.Finalise(UseCacheImmediatelyAfter, startDate, , , ex1)
        Catch ex As Exception
          res.Finalise(UseCacheImmediatelyAfter, startDate, , ex)
        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          dataAdapter.Dispose()
        End Try

        ' Failed queries skip ApplyLinq and the max-rows callback.
        If Not res.Success Then Return res
      End If

      If res.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(res)
      ' Callers always get a new item from ApplyLinq, never the cached instance itself.
      Return res.ApplyLinq(WebUID)
    Finally
      ' Runs on every exit, including the early security returns where ShowDALHourGlass was never
      ' invoked.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class
End Namespace
