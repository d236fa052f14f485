' Reads the self-employment list for one tax return through a stored procedure and keeps the
' results in an in-memory cache held by this API instance. Get first purges expired entries, then
' reuses the latest-expiring cached entry whose TaxReturnID passes ExactMatch. Only when nothing
' matches does it query the database, cut the rows to the configured maximum, cache the new entry
' and finalise it with timing or error details. RENNONOR hooks are called around this to show and
' hide the hour-glass and to report truncated results.
#Region " Imports "

Imports System.Collections.Concurrent
Imports System.ComponentModel

Imports TELRAREL.Common.DAL.Framework

Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Imports System.Web

#End Region

Namespace DAL.Silos.TaxSelfEmployment_USList

   Public Class API
      Private ReadOnly _appDbCredentials As AppDBCredentials

      ''' <summary>
      ''' Cached entries for this instance only. BlockingCollection lets the TryTake/Add purge in
      ''' Get run safely alongside other callers.
      ''' </summary>
      Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
      Friend Property CacheName As String = "TaxSelfEmployment_USList"

#Region " Constructors "

      Public Sub New(ByVal appDbCredentials As AppDBCredentials)
         _appDbCredentials = appDbCredentials
      End Sub

#End Region

      Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
         Get
            ' True only when exactly one cached entry carries this id, so both no match and a
            ' duplicate id give False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
         End Get
      End Property

#Region " Get "

      Public Function [Get](Optional ByVal TaxReturnID? As Integer = Nothing) As CacheItem

         ' Acts as the default result; a cache hit below replaces it with the cached entry, whose
         ' own ProcName and settings then apply.
         Dim cacheItem As New CacheItem(TaxReturnID) With {.ProcName = "usp_GetTaxSelfEmployment_USList", .RootName = "TaxSelfEmployment_USList", .RootDisplayName = "TaxSelfEmployment_USList"}

         Dim username As String = Nothing

         RENNONOR.LastActivityDateTime = Date.Now

         Try

            ' get rid of all expired items
            For n = 1 To CacheItemList.Count
               Dim taken As CacheItem = Nothing
               ' The default queue inside BlockingCollection takes from the front and adds to the
               ' back, so Count passes inspect each original entry once. For example, 3 entries
               ' with one expired means 3 takes and 2 re-adds.
               If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            '' populate from cache list if present
            For Each item In From i In CacheItemList Order By i.ExpiryDateTime Descending
               ' Entries are visited in descending expiry order, so the most recently extended
               ' match wins; both branches apply the same ExactMatch test on TaxReturnID.
               If item.IsMaxRows Then
                  If ExactMatch(item.TaxReturnID, TaxReturnID) Then
                     cacheItem = item : Exit For
                  End If
               Else
                  If ExactMatch(item.TaxReturnID, TaxReturnID) Then
                     cacheItem = item : Exit For
                  End If
               End If
            Next

            ' MasterData is still Nothing only when no cached entry was picked, so this block runs
            ' on a cache miss.
            If cacheItem.MasterData Is Nothing Then

               ' Ticks give the id that CacheExists looks up later.
               cacheItem.CacheItemID = Date.Now.Ticks
               ' timeout for slow queries
               cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_USList)
               ' Expiry minutes and row cap are read per procedure, so each stored procedure can
               ' have its own limits.
               cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_USList)
               cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_USList)

               Dim conn As New Connection
               Dim cmd As SqlCommand
               Dim da As New SqlDataAdapter
               Dim dt As New DataTable
               Dim startTicks As Long = Date.Now.Ticks

               cacheItem.Parameters = cacheItem.SQLParameters

               Try
                  RENNONOR.ShowDALHourGlass?.Invoke()

                  ' A failed open is thrown here so that the general Exception handler below
                  ' records conn.ConnectionError through Finalise.
                  If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                  cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}

                  cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                  da.SelectCommand = cmd
                  ' BeginLoadData and EndLoadData bracket the fill so the table suspends
                  ' notifications and constraint checks while rows load.
                  dt.BeginLoadData()
                  da.Fill(dt)
                  dt.EndLoadData()

                  Dim returnedRowsCount As Integer = dt.Rows.Count

                  ' When MaxRows is Nothing the comparison yields Nothing, which If treats as
                  ' False, so nothing is cut. Example: 1200 rows with MaxRows 1000 sets IsMaxRows
                  ' and keeps the first 1000.
                  If returnedRowsCount > cacheItem.MaxRows Then
                     cacheItem.IsMaxRows = True
                     dt = dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                  End If

                  cacheItem.MasterData = dt

                  ' Only a successful fill reaches this line, so failed queries are never cached.
                  CacheItemList.Add(cacheItem)

                  cacheItem.Finalise(username, startTicks)

               Catch ex As SqlException
                  ' SQL errors and other errors go into different optional arguments of Finalise.
                  cacheItem.Finalise(username, startTicks, ,, ex)
               Catch ex As Exception
                  cacheItem.Finalise(username, startTicks, , ex)
               Finally
                  ' Runs on success and failure alike, so the connection and adapter are released
                  ' either way.
                  If conn IsNot Nothing Then conn.CloseConn()
                  conn.Dispose()
                  da.Dispose()
               End Try

               ' A failed entry returns before the max-rows hook, so only successful data triggers
               ' it.
               If Not cacheItem.Success Then Return cacheItem

            End If

            ' Fires for cached hits as well as fresh queries, so every call that returns truncated
            ' data reports it.
            If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

            Return cacheItem

         Finally
            ' Runs on every exit, including cache hits where the hour-glass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
         End Try

      End Function

#End Region

   End Class

End Namespace
