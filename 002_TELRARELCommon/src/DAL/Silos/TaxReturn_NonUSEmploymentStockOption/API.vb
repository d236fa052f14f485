' Serves tax return non-US employment stock option data from a per-instance in-memory cache,
' falling back to the stored procedure usp_GetTaxReturn_NonUSEmploymentStockOption on a miss.
' API.Get optionally resolves the caller's CompositeUserName from WebUID, drops expired cache
' items, and looks for a cached item with a matching TaxReturnID. On a miss it fills a DataTable,
' truncates it to MaxRows and caches it. Every successful path ends in CacheItem.ApplyLinq, which
' hands back a copy filtered by the user's permitted CLIENTID values.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel

Namespace DAL.Silos.TaxReturn_NonUSEmploymentStockOption
   Public Class API
      ''' <summary>
      ''' Connection details used each time a cache miss opens a database connection.
      ''' </summary>
      Private ReadOnly _appDbCredentials As AppDBCredentials
      Public Sub New(ByVal appDbCredentials As AppDBCredentials)
         _appDbCredentials = appDbCredentials
      End Sub

      ''' <summary>
      ''' Shared by every Get call on this instance; BlockingCollection lets concurrent callers take
      ''' and re-add items without extra locking.
      ''' </summary>
      Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
      Friend Property CacheName As String = "TaxReturn_NonUSEmploymentStockOption"

      Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
         Get
            ' True only when exactly one cached item has this id, so zero matches or duplicates
            ' both give False.
            Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
         End Get
      End Property

      Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing,
                            Optional ByVal WebUID As Integer? = Nothing) As CacheItem
         ' The new item is seeded with TaxReturnID so its SQLParameters carry the requested
         ' filter.
         Dim result As CacheItem = New CacheItem(TaxReturnID)

         With result
            .ProcName = "usp_GetTaxReturn_NonUSEmploymentStockOption"
            .RootName = "TaxReturn_NonUSEmploymentStockOption"
            .RootDisplayName = "TDO"

            Dim CompositeUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
               'Check limited initialisation parameters, i.e. don't hit the database, just return an empty result set. 
               If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                  ' With row security on and no WebUID, a successful empty result is returned
                  ' without a database call.
                  result.Finalise(CompositeUserName,
                                  Nothing,
                                  Nothing,
                                  Nothing,
                                  Nothing,
                                  True)
                  Return result
               End If

               'Fetch CompositeUserName
               If WebUID IsNot Nothing Then
                  Dim userItem As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                  ' A failed user lookup ends the call and passes that lookup's error message
                  ' through.
                  If Not userItem.Success Then
                     result.Finalise(CompositeUserName,
                                     Nothing,
                                     userItem.ExtendedErrorMessage,
                                     Nothing,
                                     Nothing,
                                     False)
                     Return result
                  End If
                  ' Takes CompositeUserName from the first row of the user lookup.
                  CompositeUserName = userItem.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
               End If

               'CacheItemList houskeeping
               For n = 1 To CacheItemList.Count
                  Dim taken As CacheItem = Nothing
                  If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
               Next

               'Look for a suitable cache hit
               For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                  If cachedItem.IsMaxRows Then
                     If Not GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        Continue For
                     End If
                     result = cachedItem
                     Exit For
                  Else
                     If GeneralHelpers.ExactMatch(cachedItem.TaxReturnID, TaxReturnID) Then
                        result = cachedItem
                        Exit For
                     End If
                  End If
               Next

               ' MasterData is still Nothing only on a miss, and then result is still the With
               ' target, so the assignments below set up the fresh item.
               If result.MasterData Is Nothing Then
                  .CacheItemID = Date.Now.Ticks
                  ' Timeout, expiry and row limit are looked up per stored procedure from the data
                  ' layer.
                  .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSEmploymentStockOption)
                  .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSEmploymentStockOption)
                  .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSEmploymentStockOption)

                  Dim conn As Connection = New Connection
                  Dim sqlComm As SqlCommand
                  Dim da As SqlDataAdapter = New SqlDataAdapter
                  Dim dt As DataTable = New DataTable
                  Dim SQLStartTime As Long = Date.Now.Ticks

                  .Parameters = result.SQLParameters

                  Try
                     RENNONOR.ShowDALHourGlass?.Invoke()

                     ' A failed open becomes an exception so the general Catch below records
                     ' conn.ConnectionError.
                     If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                     End If

                     sqlComm = New SqlCommand With {.Connection = conn.Conn,
                                                    .CommandType = CommandType.StoredProcedure,
                                                    .CommandTimeout = result.QueryTimeout,
                                                    .CommandText = result.ProcName}
                     sqlComm.Parameters.AddRange(result.SQLParameters.ToArray)
                     da.SelectCommand = sqlComm

                     dt.BeginLoadData()
                     da.Fill(dt)
                     dt.EndLoadData()

                     ' For example, with MaxRows 500 and 620 rows fetched, IsMaxRows is set and
                     ' the first 500 rows are kept. If MaxRows is Nothing, the comparison is not
                     ' True, so nothing is truncated.
                     If dt.Rows.Count > result.MaxRows Then
                        .IsMaxRows = True
                        dt = dt.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable
                     End If

                     .MasterData = dt
                     ' The item is cached only after a fill that threw nothing, so failed fetches
                     ' are never reused.
                     CacheItemList.Add(result)
                     result.Finalise(CompositeUserName,
                                     SQLStartTime,
                                     Nothing,
                                     Nothing,
                                     Nothing,
                                     False)

                  Catch ex1 As SqlException
                     ' SqlException goes into its own Finalise argument, apart from the general
                     ' exception slot used below.
                     result.Finalise(CompositeUserName,
                                     SQLStartTime,
                                     Nothing,
                                     Nothing,
                                     ex1,
                                     False)
                  Catch ex2 As Exception
                     result.Finalise(CompositeUserName,
                                     SQLStartTime,
                                     Nothing,
                                     ex2,
                                     Nothing,
                                     False)
                  Finally
                     ' Runs on success and on failure, so the connection and adapter are released
                     ' either way.
                     conn?.CloseConn()
                     conn?.Dispose()
                     da?.Dispose()
                  End Try

                  If Not result.Success Then
                     ' Failures return the unfiltered item with its error, skipping ApplyLinq.
                     Return result
                  End If
               End If

               If result.IsMaxRows Then
                  ' Lets the host react when results were cut to MaxRows.
                  RENNONOR.HandleDALIsMaxRows?.Invoke(result)
               End If

               ' Callers get a filtered copy, so cached MasterData is never handed out directly.
               Return result.ApplyLinq(WebUID)
            Finally
               ' Runs on every exit, including the early returns above.
               RENNONOR.HideDALHourGlass?.Invoke()
            End Try
         End With
      End Function
   End Class

   Public Class CacheExpiry
   End Class

   Public Class CacheItem
      Inherits TELRAREL.Common.DAL.Framework.CacheItem

      Property TaxReturnID As Integer?

      Public ReadOnly Property SQLParameters As List(Of SqlParameter)
         Get
            ' Builds a new list on each access, so each command gets its own SqlParameter
            ' instances.
            Return New List(Of SqlParameter) From {
               ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
            }
         End Get
      End Property

      ''' <summary>
      ''' Holds the same entries as SQLParameters in a separate list.
      ''' </summary>
      Public ReadOnly Property LinqParameters As List(Of SqlParameter)
         Get
            Dim result As List(Of SqlParameter) = New List(Of SqlParameter)

            result.AddRange(SQLParameters)

            Return result
         End Get
      End Property

      Public Sub New()

      End Sub

      Public Sub New(ByVal TaxReturnID As Integer?)
         Me.TaxReturnID = TaxReturnID
      End Sub

      ''' <summary>
      ''' Copies the metadata into a new item and fills MasterData with rows the WebUID may see.
      ''' Without a WebUID, all rows are copied.
      ''' </summary>
      Public Shadows Function ApplyLinq(ByVal WebUID As Integer?) As CacheItem
         Dim result As CacheItem = New CacheItem(TaxReturnID) With {
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
         }
         Dim iColl As List(Of Integer?) = New List(Of Integer?)

         If WebUID IsNot Nothing Then
            ' Distinct CLIENTID values that RowSecurity grants to this WebUID.
            iColl = GeneralHelpers.DistinctValues(Of Integer?)(RENNONOR.DataLayer.RowSecurity.Get(Nothing, WebUID, False, True).Data, Silos.RowSecurity.Fields.CLIENTID)
         End If

         If WebUID IsNot Nothing Then
            Dim iEnum As IEnumerable(Of DataRow)

            Try
               ' Rows with a null CLIENTID are kept. Rows whose CLIENTID is absent from iColl are
               ' dropped.
               iEnum = MasterData.AsEnumerable.Where(Function(row)
                                                        If WebUID IsNot Nothing Then
                                                           If row.Field(Of Integer?)(Fields.CLIENTID) IsNot Nothing Then
                                                              If Not iColl.Contains(row.Field(Of Integer?)(Fields.CLIENTID)) Then
                                                                 Return False
                                                              End If
                                                           End If
                                                        End If
                                                        Return True
                                                     End Function).Select(Function(row) row)
            Catch ex As Exception
               Throw New Exception("Linq filtering exception for TaxReturn_NonUSEmploymentStockOption", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so Clone is used to give an empty table
            ' with the same columns.
            If iEnum Is Nothing OrElse iEnum.Count = 0 Then
               result.MasterData = MasterData.Clone()
            Else
               result.MasterData = iEnum.CopyToDataTable
            End If
         Else
            ' Copy duplicates schema and rows, keeping the cached table separate from the
            ' caller's.
            result.MasterData = MasterData.Copy
         End If

         Return result
      End Function
   End Class
End Namespace
