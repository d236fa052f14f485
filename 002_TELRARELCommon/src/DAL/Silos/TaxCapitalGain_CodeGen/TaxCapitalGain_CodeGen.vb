' Serves the rows of the usp_GetTaxCapitalGain_CodeGen stored procedure for a TaxReturnID, with
' results held in memory. Each call to API.Get first drops expired items from the instance's
' CacheItemList, then reuses a stored item whose TaxReturnID matches. Otherwise it runs the
' procedure with the timeout, expiry and row limit configured for it. It caps the rows, stores the
' item and finalises it with any error. Show/hide hourglass and max-rows callbacks on the shared
' helper are raised along the way. CacheItem carries the TaxReturnID key and builds the SQL
' parameter, and Fields names the returned columns.
Imports System.Collections.Concurrent
Imports Microsoft.Data

Namespace DAL.Silos.TaxCapitalGain_CodeGen
   Public Class API
      Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

      ''' <summary>
      ''' Thread-safe collection shared by every Get on this instance; Friend so code in the same
      ''' assembly can clear it to force re-queries.
      ''' </summary>
      Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
      Friend Property CacheName As String = "TaxCapitalGain_CodeGen"

      ''' <summary>
      ''' Default indexer: true only when exactly one stored item has this CacheItemID (Get sets IDs
      ''' from Date.Now.Ticks).
      ''' </summary>
      Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
         Get
            Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
         End Get
      End Property

      Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
         _appDbCredentials = appDbCredentials
      End Sub

      Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem
         ' Starts as the result for a cache miss; it is replaced by a stored item when one
         ' matches.
         Dim Cache As New CacheItem(TaxReturnID)
         Cache.ProcName = "usp_GetTaxCapitalGain_CodeGen"
         Cache.RootName = "TaxCapitalGain_CodeGen"
         Cache.RootDisplayName = "TaxCapitalGain_CodeGen"

         Dim errorText As String = Nothing

         ' Records activity time on every call, cached or not.
         Helpers.RENNONOR.LastActivityDateTime = Date.Now

         Try
            ' Remove all expired caches
            For n = 1 To CacheItemList.Count
               Dim taken As CacheItem = Nothing
               ' The loop runs as many times as there were items at the start; each pass takes one
               ' item and puts it back only if it has not expired. E.g. three items with one
               ' expired leaves two.
               If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Look for valid cache
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
               ' Both branches reuse an item when ExactMatch holds for its TaxReturnID and the
               ' requested one. Because items are visited by latest expiry first, the
               ' longest-lived match wins.
               If item.IsMaxRows Then
                  If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                     Cache = item
                     Exit For
                  End If
               Else
                  If Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                     Cache = item
                     Exit For
                  End If
               End If
            Next

            ' MasterData still Nothing means no stored item matched, so the database is queried.
            If Cache.MasterData Is Nothing Then
               Cache.CacheItemID = Date.Now.Ticks
               ' Timeout, cache lifetime and row cap are all looked up for this procedure.
               Cache.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxCapitalGain_CodeGen)
               Cache.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxCapitalGain_CodeGen)
               Cache.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxCapitalGain_CodeGen)

               Dim Connection As New Framework.Connection
               Dim SQLCmd As SqlClient.SqlCommand
               Dim SQLAdapter As New SqlClient.SqlDataAdapter
               Dim DT As New DataTable
               Dim l_DBExecStart As Long = Date.Now.Ticks
               ' Parameters records the parameter set used; the command below gets its own new
               ' objects from SQLParameters, since one SqlParameter cannot belong to two commands.
               Cache.Parameters = Cache.SQLParameters

               Try
                  'Show hour glass
                  Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                  ' A failed open becomes an exception carrying ConnectionError, which the general
                  ' Catch passes to Finalise.
                  If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                     Throw New Exception(Connection.ConnectionError)
                  End If

                  SQLCmd = New SqlClient.SqlCommand With {
                     .Connection = Connection.Conn,
                     .CommandType = CommandType.StoredProcedure,
                     .CommandTimeout = Cache.QueryTimeout,
                     .CommandText = Cache.ProcName
                  }
                  SQLCmd.Parameters.AddRange(Cache.SQLParameters.ToArray())
                  SQLAdapter.SelectCommand = SQLCmd

                  ' BeginLoadData suspends notifications, index upkeep and constraints while Fill
                  ' loads, and EndLoadData restores them.
                  DT.BeginLoadData()
                  SQLAdapter.Fill(DT)
                  DT.EndLoadData()

                  Dim SQLRowCount As Integer = DT.Rows.Count

                  ' E.g. MaxRows 500 and 620 rows returned: IsMaxRows becomes True and only the
                  ' first 500 rows are kept.
                  If SQLRowCount > Cache.MaxRows Then
                     Cache.IsMaxRows = True
                     DT = DT.AsEnumerable.Take(Cache.MaxRows).CopyToDataTable
                  End If

                  Cache.MasterData = DT
                  ' Only reached after a successful fill, so failed queries are never added to the
                  ' cache.
                  CacheItemList.Add(Cache)
                  Cache.Finalise(errorText, l_DBExecStart, Nothing, Nothing, Nothing, False)
               Catch sqe As SqlClient.SqlException
                  ' SQL errors and other errors go to different Finalise arguments.
                  Cache.Finalise(errorText, l_DBExecStart, Nothing, Nothing, sqe, False)
               Catch ex As Exception
                  Cache.Finalise(errorText, l_DBExecStart, Nothing, ex, Nothing, False)
               Finally
                  ' Runs on success and failure, so the connection is closed and the connection
                  ' and adapter are disposed either way.
                  If Connection IsNot Nothing Then
                     Connection.CloseConn()
                  End If

                  Connection.Dispose()
                  SQLAdapter.Dispose()
               End Try

               ' A failed result returns at once, skipping the max-rows handler; the outer Finally
               ' still hides the hourglass.
               If Not Cache.Success Then
                  Return Cache
               End If
            End If

            ' Raised for both reused and freshly truncated results.
            If Cache.IsMaxRows Then
               Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(Cache)
            End If

            Return Cache
         Finally
            ' Runs on every path, including cache hits where the hourglass was never shown.
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
         End Try
      End Function
   End Class

   Public Class CacheExpiry
   End Class

   ''' <summary>
   ''' Result of one query for a TaxReturnID, used as both the match key in Get and the
   ''' stored-procedure parameter.
   ''' </summary>
   Public Class CacheItem
      Inherits Framework.CacheItem

      Public Property TaxReturnID As Integer?

      Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
         Get
            Return New List(Of SqlClient.SqlParameter) From {
               DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
               }
         End Get
      End Property

      ''' <summary>
      ''' Copies SQLParameters into a new list, so it holds the same TaxReturnID parameter.
      ''' </summary>
      Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
         Get
            Dim codeGenFields As New List(Of SqlClient.SqlParameter)
            codeGenFields.AddRange(SQLParameters)

            Return codeGenFields
         End Get
      End Property

      Public Sub New()

      End Sub

      Public Sub New(ByVal TaxReturnID As Integer?)
         Me.TaxReturnID = TaxReturnID
      End Sub
   End Class

   ''' <summary>
   ''' Column names of the rows usp_GetTaxCapitalGain_CodeGen returns.
   ''' </summary>
   Public Module Fields
      Public SHARENAME As String = "SHARENAME"
      Public SHAREQTY As String = "SHAREQTY"
      Public TAXRETURNID As String = "TAXRETURNID"
      Public USDPURCHASEPRICE As String = "USDPURCHASEPRICE"
      Public USDSALEPRICE As String = "USDSALEPRICE"
      Public PURCHASEDATEUSTEXT As String = "PURCHASEDATEUSTEXT"
      Public SALEDATEUSTEXT As String = "SALEDATEUSTEXT"
      Public CCHTAXCOUNTRYCODE As String = "CCHTAXCOUNTRYCODE"
      Public ISUS As String = "ISUS"
      Public CCHTSJTYPENAME As String = "CCHTSJTYPENAME"
   End Module
End Namespace
