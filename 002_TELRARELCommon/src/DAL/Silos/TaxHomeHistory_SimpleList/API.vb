' Serves TaxHomeHistory_SimpleList results from a per-instance in-memory cache backed by the
' usp_GetTaxHomeHistory_SimpleList stored procedure, after an owner check. When row security is
' on, a WebUID is required. A given WebUID is resolved through DBUser_DALSecurity to an owner
' name, which is passed to each later Finalise. Get then purges expired items and either reuses a
' cached item matching TaxReturnID or loads and caps a new one. It returns the result of ApplyLinq
' with the WebUID.
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.TaxHomeHistory_SimpleList

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials


    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxHomeHistory_SimpleList"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID; none or duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As CacheItem

      Dim result = New CacheItem(TaxReturnID)
      result.ProcName = "usp_GetTaxHomeHistory_SimpleList"
      result.RootName = "TaxHomeHistory_SimpleList"
      result.RootDisplayName = "TaxHomeHistory_SimpleList"
      Dim ownerName As String = Nothing

      RENNONOR.LastActivityDateTime = Now

      Try

        'get the owner if we're using row security
        If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          ' Under row security, a call without a WebUID ends here with no query, finalised with
          ' its last flag True.
          result.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return result
        ElseIf WebUID.HasValue Then
          'determine owner fld
          Dim userItem As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          ' A failed user lookup is reported through the result, carrying the lookup's extended
          ' error message.
          If Not userItem.Success Then
            result.Finalise(ownerName, Nothing, userItem.ExtendedErrorMessage, Nothing, Nothing, False)
            Return result
          End If
          ' Takes the owner from the first row of the user result.
          ownerName = userItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
        ' The count is read once, so each item present at the start is taken and re-added at most
        ' once, and only unexpired items are kept.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
        Next
        ' Latest expiry comes first, so the freshest match wins; matching compares TaxReturnID
        ' only, so a cached item is reused whatever WebUID asked.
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
        ' Nothing here means no cached item was picked, so the rows are loaded.
        If result.MasterData Is Nothing Then
          ' The load time in ticks becomes the ID checked by CacheExists.
          result.CacheItemID = Now.Ticks()
          result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxHomeHistory_SimpleList)
          result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxHomeHistory_SimpleList)
          result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxHomeHistory_SimpleList)
          Dim connection As Connection = New Connection
          Dim command As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim rawDataTable As New DataTable
          Dim startTicks As Long = DateTime.Now.Ticks()
          ' The command below gets its own list from a second read of SQLParameters.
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
            ' For example, with MaxRows 200 and 250 rows returned, IsMaxRows is set and the first
            ' 200 rows are kept.
            If rawDataTable.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              rawDataTable = rawDataTable.AsEnumerable().Take(result.MaxRows).CopyToDataTable
            End If
            result.MasterData = rawDataTable
            CacheItemList.Add(result)
            result.Finalise(ownerName, startTicks, Nothing, Nothing, Nothing, False)
          Catch ex2 As SqlClient.SqlException
            result.Finalise(ownerName, startTicks, Nothing, Nothing, ex2, False)
            ' Load failures are recorded by Finalise rather than thrown, and the Success check
            ' below returns them.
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
        ' Cached and freshly loaded results both pass through ApplyLinq with the caller's WebUID
        ' before return.
        Return result.ApplyLinq(WebUID)
      Finally
        ' Runs on every exit, including early returns and cache hits where the hourglass was never
        ' shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
