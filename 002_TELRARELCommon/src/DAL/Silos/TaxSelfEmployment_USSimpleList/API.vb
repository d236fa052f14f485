' Reads a filtered self-employment list through a stored procedure and caches the results per API
' instance. Get applies row security first: with security on and no WebUID, it returns a finalised
' empty entry without querying. When a WebUID is given, the user name is looked up for logging,
' and a failed lookup ends the call. It then purges expired entries and looks for a reusable
' cached entry, querying and caching on a miss. The chosen entry is always passed through
' ApplyLinq with all request arguments.
#Region " Imports "

Imports System.Collections.Concurrent
Imports System.ComponentModel

Imports TELRAREL.Common.DAL.Framework

Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Imports System.Web

#End Region

Namespace DAL.Silos.TaxSelfEmployment_USSimpleList

   Public Class API
      Private ReadOnly _appDbCredentials As AppDBCredentials

      ''' <summary>
      ''' Cached entries for this instance, shared by every Get call on it.
      ''' </summary>
      Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
      Friend Property CacheName As String = "TaxSelfEmployment_USSimpleList"

#Region " Constructors "

      Public Sub New(ByVal appDbCredentials As AppDBCredentials)
         _appDbCredentials = appDbCredentials
      End Sub

#End Region

      Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
         Get
            ' True only when exactly one cached entry has this id; none or duplicates give False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
         End Get
      End Property

#Region " Get "

      ''' <summary>
      ''' The Boolean options default to False, so passing False cannot be told apart from leaving
      ''' them out. The cache match below treats False as an unset filter.
      ''' </summary>
      Public Function [Get](Optional ByVal TaxReturnID? As Integer = Nothing, Optional ByVal TaxSelfEmploymentID? As Integer = Nothing, Optional ByVal Expense_IsYes As Boolean = Nothing, Optional ByVal HasExpense_IsCarAndTruck As Boolean = Nothing, Optional ByVal WebUID? As Integer = Nothing) As CacheItem

         Dim cacheItem As New CacheItem(TaxReturnID, TaxSelfEmploymentID, Expense_IsYes, HasExpense_IsCarAndTruck) With {.ProcName = "usp_GetTaxSelfEmployment_USSimpleList", .RootName = "TaxSelfEmployment_USSimpleList", .RootDisplayName = "TaxSelfEmployment_USSimpleList"}

         Dim username As String = Nothing

         RENNONOR.LastActivityDateTime = Date.Now

         Try

            If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
               ' don't bother executing anything as no user logged in therefore no secure data will be shown hence empty datatable returned
               cacheItem.Finalise(Nothing, Nothing,,,, True)
               Return cacheItem
            End If

            If WebUID.HasValue Then
               ' The user name is taken from the first row, so a successful lookup is assumed to
               ' return at least one row. It is passed to every Finalise call below.
               Dim dbUser As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
               If dbUser.Success Then
                  username = dbUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
               Else
                  ' The security lookup's error message is copied onto this entry, and the call
                  ' returns before any cache or database work.
                  cacheItem.Finalise(username, , dbUser.ExtendedErrorMessage,,, False)
                  Return cacheItem
               End If
            End If

            ' get rid of all expired items
            For n = 1 To CacheItemList.Count
               Dim taken As CacheItem = Nothing
               ' Takes each original entry once from the front of the queue and re-adds only those
               ' still unexpired.
               If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            '' populate from cache list if present
            For Each item In From i In CacheItemList Order By i.ExpiryDateTime Descending
               If item.IsMaxRows Then
                  ' A truncated entry lacks rows beyond the cap, so it is reused only when all
                  ' four filters pass ExactMatch against the request.
                  If _
                     ExactMatch(item.TaxReturnID, TaxReturnID) AndAlso ExactMatch(item.TaxSelfEmploymentID, TaxSelfEmploymentID) AndAlso ExactMatch(item.Expense_IsYes, Expense_IsYes) AndAlso
                     ExactMatch(item.HasExpense_IsCarAndTruck, HasExpense_IsCarAndTruck) Then
                     cacheItem = item : Exit For
                  End If
               Else
                  ' A complete entry is reused when each of its filters is unset (Nothing or
                  ' False) or equals the request. For example, a cached entry with only
                  ' TaxReturnID 5 serves a request for TaxReturnID 5 and TaxSelfEmploymentID 9,
                  ' and ApplyLinq then receives the 9. A cached Expense_IsYes of True does not
                  ' serve a request with False.
                  If _
                     (item.TaxReturnID Is Nothing OrElse ExactMatch(item.TaxReturnID, TaxReturnID)) AndAlso (item.TaxSelfEmploymentID Is Nothing OrElse ExactMatch(item.TaxSelfEmploymentID, TaxSelfEmploymentID)) AndAlso
                     (Not item.Expense_IsYes OrElse item.Expense_IsYes = Expense_IsYes) AndAlso (Not item.HasExpense_IsCarAndTruck OrElse item.HasExpense_IsCarAndTruck = HasExpense_IsCarAndTruck) Then
                     cacheItem = item : Exit For
                  End If
               End If
            Next

            ' Runs only on a cache miss, when the new entry still has no MasterData.
            If cacheItem.MasterData Is Nothing Then

               ' The tick-based id is what CacheExists looks for; expiry, timeout and row cap come
               ' from per-procedure settings.
               cacheItem.CacheItemID = Date.Now.Ticks
               ' timeout for slow queries
               cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_USSimpleList)
               cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_USSimpleList)
               cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmployment_USSimpleList)

               Dim conn As New Connection
               Dim cmd As SqlCommand
               Dim da As New SqlDataAdapter
               Dim dt As New DataTable
               Dim startTicks As Long = Date.Now.Ticks

               cacheItem.Parameters = cacheItem.SQLParameters

               Try
                  RENNONOR.ShowDALHourGlass?.Invoke()

                  ' A failed open becomes an exception so that Finalise records
                  ' conn.ConnectionError.
                  If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                  cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}

                  cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                  da.SelectCommand = cmd
                  dt.BeginLoadData()
                  da.Fill(dt)
                  dt.EndLoadData()

                  Dim returnedRowsCount As Integer = dt.Rows.Count

                  ' A Nothing MaxRows makes this comparison Nothing, which If treats as False.
                  ' Example: 600 rows with a cap of 500 keep the first 500 and set IsMaxRows.
                  If returnedRowsCount > cacheItem.MaxRows Then
                     cacheItem.IsMaxRows = True
                     dt = dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable
                  End If

                  cacheItem.MasterData = dt

                  ' Only successful fills are cached, and they are stored before ApplyLinq, so
                  ' later requests can filter the same rows differently.
                  CacheItemList.Add(cacheItem)

                  cacheItem.Finalise(username, startTicks)

               Catch ex As SqlException
                  cacheItem.Finalise(username, startTicks, ,, ex)
               Catch ex As Exception
                  cacheItem.Finalise(username, startTicks, , ex)
               Finally
                  If conn IsNot Nothing Then conn.CloseConn()
                  conn.Dispose()
                  da.Dispose()
               End Try

               ' Failed queries return their error entry directly, skipping the max-rows hook and
               ' ApplyLinq.
               If Not cacheItem.Success Then Return cacheItem

            End If

            If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

            ' Both cache hits and fresh results go through ApplyLinq with every request argument,
            ' including WebUID.
            Return cacheItem.ApplyLinq(TaxReturnID, TaxSelfEmploymentID, Expense_IsYes, HasExpense_IsCarAndTruck, WebUID)
         Finally
            ' Runs on every exit, including the early security returns where the hour-glass was
            ' never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
         End Try

      End Function

#End Region

   End Class

End Namespace
