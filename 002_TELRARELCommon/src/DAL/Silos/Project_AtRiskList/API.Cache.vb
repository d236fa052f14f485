' Serves the at-risk project list filtered by assigned user, client, project type and tax
' authority, reusing cached query results where they can answer the request. Get first drops
' expired entries, then looks for the newest cached result whose filters cover the request. Only
' when none is found does it run the stored procedure, cap the rows and add the result to the
' shared cache list. Whatever item is chosen, ApplyLinq narrows it to the requested filters before
' it is returned.
Imports TELRAREL.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.Project_AtRiskList

Public Class API

#Region "Properties"
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region


#Region "Cache"
  Friend Property CacheItemList() As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName() As String = "Project_AtRiskList"

  ''' <summary>Returns whether or not a data item exists within the Cache</summary>
  ''' <remarks></remarks>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Dim itms = From item In CacheItemList
                 Where item.CacheItemID = id

      ' True only when exactly one item has the ID; no match and a duplicate both give False.
      Return (itms.Count = 1)
    End Get
  End Property
#End Region

#Region "Constructor"
  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region "Public Get Function"

  Public Function [Get](Optional ByVal AssignedToUID As Integer? = Nothing, Optional ByVal ClientID As Integer? = Nothing, Optional ByVal ProjectTypeID As Integer? = Nothing, Optional ByVal TaxAuthorityID As Integer? = Nothing) As CacheItem

    '-------------------------------------------------------------------------------
    'Gets the list of at risk projects
    '
    '-------------------------------------------------------------------------------
    Dim _cacheItem As CacheItem
    Dim _itm As CacheItem
    Dim msg As String = Nothing
    Dim dtStarted As Long

    'Create cache item 
    _cacheItem = New CacheItem(AssignedToUID, ClientID, ProjectTypeID, TaxAuthorityID)
    _cacheItem.ProcName = "usp_GetProject_AtRiskList"
    _cacheItem.RootName = "Project_AtRiskList"
    _cacheItem.RootDisplayName = "Project_AtRiskList"

    'Record last activity time so we don't try to refresh the user in the background while performing DAL functionality
    TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      'Remove all items that have expired
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next

      'Locate the most recent item that can be applied
      For Each _itm In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        ' A truncated result holds only part of its rows, so it is reused only when every filter
        ' matches exactly; otherwise ApplyLinq could miss rows that were cut off.
        If _itm.IsMaxRows Then
          If ExactMatch(_itm.AssignedToUID, AssignedToUID) AndAlso ExactMatch(_itm.ClientID, ClientID) AndAlso ExactMatch(_itm.ProjectTypeID, ProjectTypeID) AndAlso ExactMatch(_itm.TaxAuthorityID, TaxAuthorityID) Then
            _cacheItem = _itm
            Exit For
          End If
        Else
          ' A complete result answers any request it is broader than: a cached item with every
          ' filter Nothing serves a request for ClientID 5, and ApplyLinq then keeps only client
          ' 5's rows.
          If (_itm.AssignedToUID Is Nothing OrElse ExactMatch(_itm.AssignedToUID, AssignedToUID)) AndAlso (_itm.ClientID Is Nothing OrElse ExactMatch(_itm.ClientID, ClientID)) AndAlso (_itm.ProjectTypeID Is Nothing OrElse ExactMatch(_itm.ProjectTypeID, ProjectTypeID)) AndAlso (_itm.TaxAuthorityID Is Nothing OrElse ExactMatch(_itm.TaxAuthorityID, TaxAuthorityID)) Then
            _cacheItem = _itm
            Exit For
          End If
        End If
      Next

      'If _cacheItem doesn't have a MasterData set then no _cacheItem was found in the cache list so create one by querying the DAL
      If _cacheItem.MasterData Is Nothing Then
        ' The creation tick count becomes the ID that CacheExists looks up.
        _cacheItem.CacheItemID = DateTime.Now.Ticks
        _cacheItem.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProject_AtRiskList)
        _cacheItem.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProject_AtRiskList)
        _cacheItem.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProject_AtRiskList)

        Dim conn As New Framework.Connection
        Dim cm As Microsoft.Data.SqlClient.SqlCommand
        Dim da As New Microsoft.Data.SqlClient.SqlDataAdapter
        Dim dt As New DataTable

        dtStarted = DateTime.Now.Ticks
        _cacheItem.Parameters = _cacheItem.SQLParameters

        Try
          TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

          cm = New Microsoft.Data.SqlClient.SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = _cacheItem.QueryTimeout,
            .CommandText = _cacheItem.ProcName
          }
          cm.Parameters.AddRange(_cacheItem.SQLParameters.ToArray)

          da.SelectCommand = cm
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          Dim rowCount As Integer = dt.Rows.Count

          ' For example, with MaxRows 500 and 620 rows returned, the first 500 rows are kept and
          ' the item is flagged, so later requests reuse it only on an exact filter match.
          If rowCount > _cacheItem.MaxRows Then
            _cacheItem.IsMaxRows = True
            dt = dt.AsEnumerable.Take(_cacheItem.MaxRows).CopyToDataTable
          End If

          'Cache the results
          _cacheItem.MasterData = dt
          ' Only results that filled without error reach the cache; a query that throws is never
          ' stored.
          CacheItemList.Add(_cacheItem)

          _cacheItem.Finalise(msg, dtStarted)

        Catch ex As Microsoft.Data.SqlClient.SqlException
          _cacheItem.Finalise(msg, dtStarted, nSQLEx:=ex)

        Catch ex As Exception
          _cacheItem.Finalise(msg, dtStarted, nEx:=ex)

        Finally
          'Close connection
          If (conn IsNot Nothing) Then conn.CloseConn()
          conn.Dispose()
          da.Dispose()

        End Try

        ' A failed item is returned as is, without ApplyLinq, carrying the error recorded by
        ' Finalise.
        If Not _cacheItem.Success Then
          Return _cacheItem
        End If
      End If

      ' The max-rows handler is invoked for truncated data whether it came from the cache or from
      ' the query just run.
      If _cacheItem.IsMaxRows Then TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(_cacheItem)

      'Return requested data by applying linq
      Return _cacheItem.ApplyLinq(AssignedToUID, ClientID, ProjectTypeID, TaxAuthorityID)

    Finally
      ' Hiding runs on every path, including cache hits where the hourglass was never shown.
      TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()


    End Try

  End Function

#End Region

End Class
End Namespace
