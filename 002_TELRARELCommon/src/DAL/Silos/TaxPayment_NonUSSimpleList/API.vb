' Fetches a short list of tax payments for one TaxReturnID through
' usp_GetTaxPayment_NonUSSimpleList, caching results the same way the full list does but adding
' per-user row security. When row security is on, a WebUID is required. The WebUID is resolved to
' a composite login, which is recorded on each Finalise call. The cached table is keyed by
' TaxReturnID alone and shared across users. ApplyLinq narrows it to the user's clients before it
' is returned. A successful call therefore returns a new item, not the cached instance.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxPayment_NonUSSimpleList

Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxPayment_NonUSSimpleList"

  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](
    Optional TaxReturnID As Integer? = Nothing,
    Optional WebUID As Integer? = Nothing
  ) As CacheItem

    Dim resultItem As CacheItem = New CacheItem(TaxReturnID)

    resultItem.ProcName = "usp_GetTaxPayment_NonUSSimpleList"
    resultItem.RootName = "TaxPayment_NonUSSimpleList"
    resultItem.RootDisplayName = "TaxPayment_NonUSSimpleList"

    Dim CompositeWebLogin As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now
    Try

      ' With row security enabled, a call without WebUID returns before any cache or database
      ' work.
      If RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
        resultItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return resultItem
      End If

      If WebUID.HasValue Then
        ' The composite login comes from the first row of the security lookup and goes to every
        ' later Finalise call. A failed lookup returns at once, carrying the lookup's extended
        ' error message.
        Dim webLogin As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If webLogin.Success Then
          CompositeWebLogin = webLogin.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        Else
          resultItem.Finalise(CompositeWebLogin, Nothing, webLogin.ExtendedErrorMessage)
          Return resultItem
        End If
      End If

      ' Count is read once. Taking that many items from the default queue and re-adding only those
      ' whose ExpiryDateTime is still ahead cycles through the list once and drops expired
      ' entries.
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next

      ' WebUID plays no part in the match, so one cached table serves every user for a
      ' TaxReturnID. Among matching live entries, the one with the latest expiry wins.
      For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        If cachedItem.IsMaxRows Then
          If ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
            resultItem = cachedItem
            Exit For
          End If
        Else
          If ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
            resultItem = cachedItem
            Exit For
          End If
        End If
      Next

      ' Only a miss, with no MasterData yet, goes to the database; the tick count below becomes
      ' the entry's CacheExists id.
      If resultItem.MasterData Is Nothing Then

        resultItem.CacheItemID = Date.Now.Ticks
        resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPayment_NonUSSimpleList)
        resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPayment_NonUSSimpleList)
        resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPayment_NonUSSimpleList)

        Dim conn As Connection = New Connection
        Dim command As SqlCommand
        Dim dataAdapter As SqlDataAdapter = New SqlDataAdapter
        Dim resultTable As DataTable = New DataTable
        Dim startTicks As Long = Date.Now.Ticks

        ' SQLParameters returns new objects on each read. The stored list and the command's array
        ' therefore never share a SqlParameter, which can sit in only one collection.
        resultItem.Parameters = resultItem.SQLParameters

        Try

          If RENNONOR.ShowDALHourGlass IsNot Nothing Then
            RENNONOR.ShowDALHourGlass.Invoke()
          End If

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          command = New SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = resultItem.QueryTimeout,
            .CommandText = resultItem.ProcName
          }
          command.Parameters.AddRange(resultItem.SQLParameters.ToArray)

          dataAdapter.SelectCommand = command
          resultTable.BeginLoadData()
          dataAdapter.Fill(resultTable)
          resultTable.EndLoadData()

          Dim rowCount As Integer = resultTable.Rows.Count
          ' Example: with MaxRows 100 and 150 rows, IsMaxRows is set and the first 100 rows are
          ' kept.
          If rowCount > resultItem.MaxRows Then
            resultItem.IsMaxRows = True
            resultTable = (From row In resultTable.AsEnumerable Take resultItem.MaxRows).CopyToDataTable()
          End If

          resultItem.MasterData = resultTable

          ' The unfiltered table is cached before Finalise, so any user's later call can reuse it.
          CacheItemList.Add(resultItem)
          resultItem.Finalise(CompositeWebLogin, startTicks)
        Catch ex As SqlException
          resultItem.Finalise(CompositeWebLogin, startTicks, Nothing, Nothing, ex)
        Catch ex As Exception
          resultItem.Finalise(CompositeWebLogin, startTicks, Nothing, ex)
        Finally
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
          dataAdapter.Dispose()
        End Try

        ' A failed fetch returns before both the max-rows handler and ApplyLinq.
        If Not resultItem.Success Then
          Return resultItem
        End If

      End If

      If resultItem.IsMaxRows Then
        If RENNONOR.HandleDALIsMaxRows IsNot Nothing Then
          RENNONOR.HandleDALIsMaxRows.Invoke(resultItem)
        End If
      End If

      ' ApplyLinq builds a new item with its own table, so filtering for this WebUID never alters
      ' the shared cached rows.
      Return resultItem.ApplyLinq(WebUID)

    Finally
      ' Hide runs on every exit, including early returns and cache hits, though Show is invoked
      ' only on a miss.
      If RENNONOR.HideDALHourGlass IsNot Nothing Then
        RENNONOR.HideDALHourGlass.Invoke()
      End If
    End Try

  End Function

End Class

End Namespace
