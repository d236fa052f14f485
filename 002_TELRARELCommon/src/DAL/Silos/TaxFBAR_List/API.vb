' Returns the rows of stored procedure usp_GetTaxFBAR_List, caching each result in CacheItemList,
' which all Get calls on one instance share. Get purges expired items, then takes the newest
' cached item with an exactly matching TaxReturnID. On a miss it connects with the constructor's
' credentials, fills a DataTable, cuts it to MaxRows and stores the item. The host's hourglass
' callbacks bracket the work, and truncated results are handed to HandleDALIsMaxRows.
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxFBAR_List
Public Class API


#Region " Constructor "

  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

  Public Sub New(appDbCredentials As Framework.AppDBCredentials)

    _appDbCredentials = appDbCredentials

  End Sub

#End Region

#Region "Data Members"
  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxFBAR_List"

#End Region

#Region " Public Properties "

  Default Public Overloads ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only for exactly one item with the ID; none or duplicates both yield False.
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region " Public Methods "

#Region " Read "

  Public Overloads Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem

    Dim m As CacheItem = New CacheItem(TaxReturnID)
    m.ProcName = "usp_GetTaxFBAR_List"
    m.RootName = "TaxFBAR_List"
    m.RootDisplayName = "TaxFBAR_List"
    Dim ParameterDescription As String = Nothing

    'Update last activity in the DataLayer variable... If the app exceeds the Timeout, this information can then be shared (via API) with the Client App
    RENNONOR.LastActivityDateTime = Date.Now

    Try

      'Remove Expired CacheItems
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        ' Count is evaluated once at loop start, so every original item is taken once and re-added
        ' only while its ExpiryDateTime is in the future.
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      'Get newest CacheItem first, since older duplicates may exist (e.g. different Max Row value)
      For Each cache As CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
        ' The two branches apply an identical ExactMatch, so the first match in descending expiry
        ' order wins either way.
        If cache.IsMaxRows Then
          If GeneralHelpers.ExactMatch(cache.TaxReturnID, TaxReturnID) Then
            m = cache
            Exit For
          End If
        Else
          If GeneralHelpers.ExactMatch(cache.TaxReturnID, TaxReturnID) Then
            m = cache
            Exit For
          End If
        End If
      Next

      ' MasterData stays Nothing only when no cached item matched, which is the sole path to the
      ' database.
      If m.MasterData Is Nothing Then

        m.CacheItemID = Date.Now.Ticks
        m.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxFBAR_List)
        m.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxFBAR_List)
        m.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxFBAR_List)

        Dim cxn As Framework.Connection = New Framework.Connection
        Dim sqlTableAdapter As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim sqlcmd As SqlClient.SqlCommand
        Dim StartTime As Long = Date.Now.Ticks

        ' Each read of SQLParameters creates new parameter objects, so the stored list differs
        ' from the command's.
        m.Parameters = m.SQLParameters

        Try

          RENNONOR.ShowDALHourGlass?.Invoke()

          If cxn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            Throw New Exception(cxn.ConnectionError)
          End If

          sqlcmd = New SqlClient.SqlCommand
          sqlcmd.Connection = cxn.Conn
          sqlcmd.CommandType = CommandType.StoredProcedure
          sqlcmd.CommandTimeout = m.QueryTimeout
          sqlcmd.CommandText = m.ProcName
          sqlcmd.Parameters.AddRange(m.SQLParameters.ToArray)

          sqlTableAdapter.SelectCommand = sqlcmd
          dt.BeginLoadData()
          sqlTableAdapter.Fill(dt)
          dt.EndLoadData()

          ' For MaxRows 200 and 250 rows returned, IsMaxRows becomes True and 200 rows remain; a
          ' result of exactly 200 rows is not flagged.
          If dt.Rows.Count > m.MaxRows Then
            m.IsMaxRows = True
            dt = dt.AsEnumerable.Take(CType(m.MaxRows, Integer)).CopyToDataTable
          End If

          m.MasterData = dt
          Me.CacheItemList.Add(m)

          m.Finalise(ParameterDescription, StartTime)

        Catch ex As SqlClient.SqlException
          ' SqlExceptions go to Finalise as the fifth argument, others as the fourth, including a
          ' failed OpenConn.
          m.Finalise(ParameterDescription, StartTime, Nothing, Nothing, ex)
        Catch ex As Exception
          m.Finalise(ParameterDescription, StartTime, Nothing, ex)
        Finally
          cxn?.CloseConn()
          cxn.Dispose()
          sqlTableAdapter.Dispose()
        End Try

        If m.Success = False Then
          Return m
        End If

      End If

      'Handle IsMaxRows
      If m.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(m)

      Return m

    Finally
      ' Always runs, including on cache hits where the hourglass was never shown.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region
#End Region

End Class
End Namespace
