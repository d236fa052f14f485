' Reads rental periods for a capital-gain property through the
' usp_GetTaxCapitalGainPropertyRentalPeriod_List stored procedure and keeps the results in an
' in-memory list of CacheItem objects keyed by property ID. Get first drops expired entries and
' then reuses the newest entry whose key matches. Otherwise it opens a connection with the
' credentials given to the constructor, fills a DataTable, trims it to the configured row limit
' and stores it. The hide-hourglass callback runs on every exit.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Framework.CacheCounterHelpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace DAL.Silos.TaxCapitalGainPropertyRentalPeriod_List
Public Class API
   ''' <summary>
   ''' Shared by all calls on this instance; BlockingCollection lets TryTake and Add run from
   ''' several threads.
   ''' </summary>
   Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
   Friend Property CacheName As String = "TaxCapitalGainPropertyRentalPeriod_List"

   ''' <summary>
   ''' True only when exactly one cached entry carries this ID; zero or duplicate matches give
   ''' False.
   ''' </summary>
   Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
         If (From item In CacheItemList
            Where item.CacheItemID = id).Count = 1 Then
            Return True
         End If

         Return False
      End Get
   End Property

   Private ReadOnly _appDbCredentials As AppDBCredentials

   Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
   End Sub

   Public Function [Get](Optional ByVal TaxCapitalGainPropertyID As Integer? = Nothing) As CacheItem

      ' Starts as an empty candidate; unless a cached entry replaces it, the later MasterData
      ' check sends it to the database.
      Dim item As New CacheItem(TaxCapitalGainPropertyID) With {
            .ProcName = "usp_GetTaxCapitalGainPropertyRentalPeriod_List",
            .RootName = "TaxCapitalGainPropertyRentalPeriod_List",
            .RootDisplayName = "TaxCapitalGainPropertyRentalPeriod_List"
         }

      Dim err As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try

         'Remove expired caches from collection.
         For n = 1 To CacheItemList.Count
            ' The loop bound is the count taken once at the start: each entry is taken out and
            ' added back only if it has not expired. With three entries of which one has expired,
            ' there are three takes and two re-adds, leaving two.
            Dim taken As CacheItem = Nothing
            If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
         Next

         'Get cache in date descending order, (the first one that matches the root key params passed in is always taken).
         For Each PSVItem In (From cacheEntry In CacheItemList
            Order By cacheEntry.ExpiryDateTime Descending)
            ' Entries are visited newest expiry first, so when several match, the one that expires
            ' last wins.
            If PSVItem.IsMaxRows Then
               If Not GeneralHelpers.ExactMatch(PSVItem.TaxCapitalGainPropertyID, TaxCapitalGainPropertyID) Then Continue For
               item = PSVItem
               Exit For
            Else
               ' Same exact-key test for uncapped entries; a match ends the search.
               If GeneralHelpers.ExactMatch(PSVItem.TaxCapitalGainPropertyID, TaxCapitalGainPropertyID) Then
                  item = PSVItem
                  Exit For
               End If
            End If
         Next

         If item.MasterData Is Nothing Then 'Get fresh.

            ' Current ticks become the new entry's ID, which CacheExists looks up.
            item.CacheItemID = DateTime.Now.Ticks
            ' Timeout, expiry minutes and row cap are all looked up for this procedure.
            item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyRentalPeriod_List)
            item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyRentalPeriod_List)
            item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxCapitalGainPropertyRentalPeriod_List)

            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim sda As New SqlDataAdapter
            Dim dt As New DataTable
            Dim start = DateTime.Now.Ticks

            item.Parameters = item.SQLParameters

            Try

               ' Only fresh fetches show the hourglass, but the outer Finally hides it on every
               ' path, including a cache hit.
               RENNONOR.ShowDALHourGlass?.Invoke()

               ' A failed open throws, and the general catch records that error on the item.
               If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                  Throw New Exception(conn.ConnectionError)
               End If

               cmd = New SqlCommand With {
                     .Connection = conn.Conn, 'Use connection object open method
                     .CommandType = CommandType.StoredProcedure, 'Command type is SP
                     .CommandTimeout = item.QueryTimeout, '0 means wait forever
                     .CommandText = item.ProcName '...execute this SP
                  }

               'Assign the SP parameters (as retrieved from cache item)
               cmd.Parameters.AddRange(item.SQLParameters.ToArray)

               sda.SelectCommand = cmd 'Run the command on the SQL server
               dt.BeginLoadData() 'Off load any non-changing indexes, expressions or constraints, (optimisation setting).
               sda.Fill(dt) 'Open the DB connection, gets the data, load into passed in PSV object, then close the connection
               dt.EndLoadData()

               ' Rows beyond MaxRows are dropped and IsMaxRows is set; with MaxRows 500 and 620
               ' rows returned, the first 500 are kept.
               If dt.Rows.Count > item.MaxRows Then
                  item.IsMaxRows = True
                  dt = dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable
               End If

               item.MasterData = dt

               ' Only a completed fill reaches this Add; an exception skips it, so failed fetches
               ' are not cached.
               CacheItemList.Add(item)

               item.Finalise(err, start, Nothing, Nothing, Nothing, False)

            Catch ex As SqlException
               ' SQL errors and other errors go to separate Finalise arguments.
               item.Finalise(err, start, Nothing, Nothing, ex, False)
            Catch ex As Exception
               item.Finalise(err, start, Nothing, ex, Nothing, False)
            Finally
               conn?.CloseConn()
               conn.Dispose()
               sda.Dispose()
            End Try

            ' A failed fetch is returned at once, skipping the max-rows callback; callers read the
            ' outcome from Success.
            If Not item.Success Then
               Return item
            End If

         End If

         ' Runs for capped entries whether they were freshly fetched or found in the cache.
         If item.IsMaxRows Then
            RENNONOR.HandleDALIsMaxRows?.Invoke(item)
         End If

         Return item

      Finally
         RENNONOR.HideDALHourGlass?.Invoke()
      End Try

   End Function

End Class
End Namespace
