' Serves usp_GetClient_TeamMemberList results through an in-memory cache keyed on four nullable
' IDs. Get first purges expired CacheItems, then reuses the latest-expiring unexpired item whose
' keys all match. Only on a miss does it query the database, truncate the rows to the configured
' limit and store the new item in CacheItemList. Failures are recorded on the returned CacheItem
' through Finalise rather than thrown, and a cache hit returns the very instance held in the
' cache.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers.Extensions

Namespace DAL.Silos.Client_TeamMemberList

  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region "Cache"

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Client_TeamMemberList"

    Default Public ReadOnly Property [CacheExists](ByVal id As Long) As Boolean
      Get
        ' True only when exactly one cached item carries this id; duplicates also give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region "New()"

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "GET()"

    Public Function [Get](
      Optional ByVal TeamMemberUID As Integer? = Nothing,
      Optional ByVal NewAdminUID As Integer? = Nothing,
      Optional ByVal NewSalesPersonUID As Integer? = Nothing,
      Optional ByVal NewTaxContactUID As Integer? = Nothing
      ) As CacheItem

      ' The new item carries the request's keys, and it is either replaced by a cache hit or
      ' filled from the database on a miss.
      Dim result As New CacheItem(TeamMemberUID, NewAdminUID, NewSalesPersonUID, NewTaxContactUID)
      result.ProcName = "usp_GetClient_TeamMemberList"
      result.RootName = "Client_TeamMemberList"
      result.RootDisplayName = "Client_TeamMemberList"
      Dim errorNo As String = Nothing
      Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Expiry...
        For n = 1 To CacheItemList.Count
          ' The loop bound is read once, so each item present at the start is taken once and
          ' re-added only if still unexpired; with three items of which one has expired, two
          ' remain afterwards.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Fetch from cache...
        For Each item In CacheItemList.Where(Function(i) i.ExpiryDateTime > Date.Now).OrderByDescending(Function(i) i.ExpiryDateTime)
          If item.IsMaxRows Then
            If Helpers.GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) AndAlso
             Helpers.GeneralHelpers.ExactMatch(item.NewAdminUID, NewAdminUID) AndAlso
             Helpers.GeneralHelpers.ExactMatch(item.NewSalesPersonUID, NewSalesPersonUID) AndAlso
             Helpers.GeneralHelpers.ExactMatch(item.NewTaxContactUID, NewTaxContactUID) Then
              result = item
              Exit For
            End If
          Else
            If Helpers.GeneralHelpers.ExactMatch(item.TeamMemberUID, TeamMemberUID) AndAlso
             Helpers.GeneralHelpers.ExactMatch(item.NewAdminUID, NewAdminUID) AndAlso
             Helpers.GeneralHelpers.ExactMatch(item.NewSalesPersonUID, NewSalesPersonUID) AndAlso
             Helpers.GeneralHelpers.ExactMatch(item.NewTaxContactUID, NewTaxContactUID) Then
              result = item
              Exit For
            End If
          End If
        Next

        ' Fetch from database...
        If result.MasterData Is Nothing Then
          ' MasterData of Nothing means no cached item matched, and the current tick count becomes
          ' the new item's CacheItemID.
          result.CacheItemID = Date.Now.Ticks
          result.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(id:=Constants.Enums.DBProcData.usp_GetClient_TeamMemberList)
          result.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(id:=Constants.Enums.DBProcData.usp_GetClient_TeamMemberList)
          result.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(id:=Constants.Enums.DBProcData.usp_GetClient_TeamMemberList)
          Dim con As New Framework.Connection
          Dim da As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim startTicks As Long = Date.Now.Ticks
          result.Parameters = result.SQLParameters

          Try
            Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            If Not con.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(con.ConnectionError)
            End If
            Dim cmd As New SqlClient.SqlCommand With {.Connection = con.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
            ' SQLParameters is read again here, so the command gets SqlParameter instances
            ' separate from those in result.Parameters, since one SqlParameter may belong to only
            ' one command's collection.
            cmd.Parameters.AddRange(result.SQLParameters.ToArray)
            da.SelectCommand = cmd
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set and only the
            ' first 500 rows are kept.
            If dt.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
            End If
            result.MasterData = dt
            ' Added only after a successful fill, so failed queries never enter the cache.
            CacheItemList.Add(result)
            result.Finalise(errorNo, startTicks)

          Catch ex1 As SqlClient.SqlException
            result.Finalise(errorNo, startTicks, sqlEx:=ex1)

          Catch ex2 As Exception
            result.Finalise(errorNo, startTicks, ex:=ex2)

          Finally
            con.CloseConn()
            con.Dispose()
            da.Dispose()
          End Try
          ' A failed query returns here, so HandleDALIsMaxRows is skipped, while the outer Finally
          ' still hides the hourglass.
          If Not result.Success Then
            Return result
          End If
        End If

        ' Return result...
        If result.IsMaxRows Then
          ' Raised for cache hits as well as fresh loads whenever the item was truncated.
          Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
        End If
        Return result

      Finally
        Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class

End Namespace
