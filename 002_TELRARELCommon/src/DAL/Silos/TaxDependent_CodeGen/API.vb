' Serves the rows of usp_GetTaxDependent_CodeGen for a tax return, keeping results in an in-memory
' list shared by all calls on one instance. Get first drops expired items, then reuses the
' latest-expiring item whose TaxReturnID matches. On a miss it opens a connection with the
' constructor's credentials, fills a table, caps it at the configured row limit and stores it.
' Either way the item passes through ApplyLinq with the two activity flags before it is returned,
' and the hourglass callbacks bracket the work.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxDependent_CodeGen

Public Class API

#Region "Tokens"

  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Holds every item this instance has loaded; Get sweeps out expired ones and adds each
  ''' successful database result.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxDependent_CodeGen"

#End Region


#Region "Constructs"

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region


#Region "Cache"

  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one item carries the ID; none or duplicates give False.
      CacheExists = CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region


#Region "Get Function"

  Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional IsActive As Boolean = False, Optional IsNotActive As Boolean = False) As CacheItem

    Dim cachedItem As New CacheItem(TaxReturnID)

    cachedItem.ProcName = "usp_GetTaxDependent_CodeGen"
    cachedItem.RootName = "TaxDependent_CodeGen"
    cachedItem.RootDisplayName = "TaxDependent_CodeGen"

    Dim err As String = Nothing

    TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      'clear out out of date caches
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        ' The count is read once, so each item present at the start is taken once and put back
        ' only if still unexpired. For example, three items with one past its ExpiryDateTime leave
        ' two.
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next

      'check if cache is avaiable and if not get from db.
      For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        ' The list is scanned latest expiry first, so the newest item matching this TaxReturnID is
        ' the one reused.
        If item.IsMaxRows Then
          'we have max rows in cache so we need to check that the cache has all rows meeting the criteria
          If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            cachedItem = item
            Exit For
          End If
        Else
          If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            cachedItem = item
            Exit For
          End If
        End If
      Next

      'Get masterData from the database
      If cachedItem.MasterData Is Nothing Then

        'build resilience data
        cachedItem.CacheItemID = DateTime.Now.Ticks
        ' Timeout, lifetime and row cap are looked up by procedure name.
        cachedItem.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(ProcNames.usp_GetTaxDependent_CodeGen)
        cachedItem.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(ProcNames.usp_GetTaxDependent_CodeGen)
        cachedItem.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(ProcNames.usp_GetTaxDependent_CodeGen)

        Dim CMNconnection As New Connection
        Dim CMNCommand As SqlCommand
        Dim CMNAdapter As New SqlDataAdapter
        Dim CMNTable As New DataTable

        Dim ms As Long = DateTime.Now.Ticks

        cachedItem.Parameters = cachedItem.SQLParameters

        Try

          TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
          ' A failed open throws with the connection's error text, which the general Catch passes
          ' to Finalise.
          If Not CMNconnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(CMNconnection.ConnectionError)

          'Set DB parameters
          CMNCommand = New SqlCommand() _
                                 With {.Connection = CMNconnection.Conn,
                                       .CommandType = CommandType.StoredProcedure,
                                       .CommandTimeout = cachedItem.QueryTimeout,
                                       .CommandText = cachedItem.ProcName}

          CMNCommand.Parameters.AddRange(cachedItem.SQLParameters.ToArray)

          'Fill the selection to the CMNsharedDB table
          CMNAdapter.SelectCommand = CMNCommand

          CMNTable.BeginLoadData()
          CMNAdapter.Fill(CMNTable)
          CMNTable.EndLoadData()

          'Determine when we have max rows in cache
          Dim RowCount As Integer = CMNTable.Rows.Count

          ' With MaxRows 500 and 620 rows returned, the first 500 are kept and IsMaxRows is set;
          ' exactly 500 rows is not flagged.
          If RowCount > cachedItem.MaxRows Then
            cachedItem.IsMaxRows = True
            CMNTable = CMNTable.AsEnumerable.Take(cachedItem.MaxRows).CopyToDataTable
          End If

          cachedItem.MasterData = CMNTable

          'store in cache
          CacheItemList.Add(cachedItem)

          cachedItem.Finalise(err, ms, Nothing, Nothing, Nothing, False)

        Catch exSQL As SqlException
          cachedItem.Finalise(err, ms, Nothing, Nothing, exSQL, False)
        Catch ex As Exception
          cachedItem.Finalise(err, ms, Nothing, ex, Nothing, False)
        Finally
          If CMNconnection IsNot Nothing Then CMNconnection.CloseConn()
          CMNconnection.Dispose()
          CMNAdapter.Dispose()
        End Try

        ' A failure thrown before Add leaves the item out of the cache, and it is returned raw
        ' without ApplyLinq.
        If cachedItem.Success = False Then
          Return cachedItem
        End If

      End If

      ' Runs for cache hits as well as fresh loads, so a truncated item triggers the handler on
      ' every Get.
      If cachedItem.IsMaxRows Then TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cachedItem)

      Return cachedItem.ApplyLinq(IsActive, IsNotActive)

    Finally

      ' Runs on every exit, including cache hits and early returns where ShowDALHourGlass was
      ' never invoked.
      TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

    End Try

  End Function

#End Region

End Class

End Namespace
