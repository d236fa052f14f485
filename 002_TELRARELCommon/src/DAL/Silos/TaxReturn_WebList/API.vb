Imports Microsoft.Data.SqlClient
Imports System.Data
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers
Imports System.Linq
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxReturn_WebList

 ''' <summary>
 ''' Loads usp_GetTaxReturn_WebList results and keeps them per instance in CacheItemList, reusing
 ''' unexpired items that can serve a request.
 ''' </summary>
 Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxReturn_WebList"

  Default ReadOnly Property CacheExists(id As Long) As Boolean
   Get
    ' True only when exactly one cached item carries this ID.
    Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
   End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)

   _appDbCredentials = appDbCredentials

  End Sub

  ''' <summary>
  ''' Nothing for a Boolean is False, so by default no open-only filter is applied.
  ''' </summary>
  Public Function [Get](Optional ByVal ClientID As Integer? = Nothing,
                        Optional ByVal TaxReturnStatusID_IsOpen As Boolean = Nothing,
                        Optional ByVal WebUID As Integer? = Nothing) As CacheItem

   Dim newItem As New CacheItem(ClientID, TaxReturnStatusID_IsOpen)

   newItem.ProcName = "usp_GetTaxReturn_WebList"
   newItem.RootName = "TaxReturn_WebList"
   newItem.RootDisplayName = "TDO"

   Dim composite As String = Nothing 'will hold the composite username of the WebUID

   ' Key for the query timeout, cache expiry and row limit settings read below.
   Const theEntity As Integer = 17544

   LastActivityDateTime = Date.Now

   Try

    'if row-security applies, then only HO has access
    If IsRowSecurity AndAlso Not WebUID.HasValue Then

     ' With row security on, a call without a WebUID gets an empty finalised item and no query
     ' runs.
     newItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
     Return newItem

    End If

    'if WebUID is supplied then obtain composite username for this UID (if this call fails then we don't do the search as this username will not be know (in complete) will be used to complete (highlight) linq filtered row
    If WebUID.HasValue Then
     Dim item = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
     If Not item.Success Then
      newItem.Finalise(composite, Nothing, item.ExtendedErrorMessage, Nothing, Nothing, False)
      Return newItem
     End If
     ' This assumes a successful lookup returns at least one row.
     composite = item.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
    End If

    'remove any expired records (I think it is only one at most, but just in case it is more hence the ForEach loop)
    For n = 1 To CacheItemList.Count
     Dim taken As CacheItem = Nothing
     If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
    Next

    'take the latest matching (can be more than one if cacheexpirymins has been reduced from original setting in the webDBUser settings list)
    For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
     ' A truncated item is reused only for the identical ClientID and flag, because narrowing it
     ' would return a partial set that looks complete.
     If item.IsMaxRows Then
      If GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(item.TaxReturnStatusID_IsOpen, New Boolean?(TaxReturnStatusID_IsOpen)) Then
       newItem = item
       Exit For
      End If
     Else
      If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
       ' A complete item loaded with the flag False serves either flag, because ApplyLinq filters
       ' for open rows afterwards. An item loaded with True only serves True.
       If item.TaxReturnStatusID_IsOpen = False OrElse (item.TaxReturnStatusID_IsOpen = TaxReturnStatusID_IsOpen) Then
        newItem = item
        Exit For
       End If
      End If
     End If
    Next

    'if masterdata is nothing then no matching cache item was found so query the database
    If newItem.MasterData Is Nothing Then

     ' The load time in ticks becomes the item's ID for CacheExists.
     newItem.CacheItemID = DateTime.Now.Ticks
     newItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(theEntity)
     newItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(theEntity)
     newItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(theEntity)

     Dim conn As New DAL.Framework.Connection
     Dim command As SqlCommand
     Dim adapter As New SqlDataAdapter
     Dim table As New DataTable

     Dim startTicks = DateTime.Now.Ticks

     newItem.Parameters = newItem.SQLParameters

     Try

      RENNONOR.ShowDALHourGlass?.Invoke()

      'open connection
      If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
       Throw New Exception(conn.ConnectionError)
      End If

      'setup command
      command = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newItem.QueryTimeout, .CommandText = newItem.ProcName}
      command.Parameters.AddRange(newItem.SQLParameters.ToArray)
      adapter.SelectCommand = command

      'execute query
      table.BeginLoadData()
      ' Fill loads every row before the limit check. For example, with MaxRows 500 and 501 rows
      ' returned, the first 500 are kept and the item is flagged IsMaxRows.
      adapter.Fill(table)
      table.EndLoadData()

      'check for max rows
      If newItem.MaxRows IsNot Nothing AndAlso table.Rows.Count > newItem.MaxRows Then

       'mark cache item as being incomplete
       newItem.IsMaxRows = True

       'limit the rows 
       table = table.AsEnumerable.Take(newItem.MaxRows.Value).CopyToDataTable

      End If

      'add completed cache item
      newItem.MasterData = table
      ' Only a successful load reaches the cache; a failed load is finalised with its exception
      ' and returned before filtering.
      CacheItemList.Add(newItem)

      newItem.Finalise(composite, startTicks, Nothing, Nothing, Nothing, False)

     Catch ex1 As SqlException

      newItem.Finalise(composite, startTicks, Nothing, Nothing, ex1, False)

     Catch ex2 As Exception

      newItem.Finalise(composite, startTicks, Nothing, ex2, Nothing, False)

     Finally

      conn?.CloseConn()
      conn.Dispose()
      adapter.Dispose()

     End Try

     ' Failures are reported through the item's Success state rather than thrown.
     If Not newItem.Success Then Return newItem

    End If

    'let the application handle a cache item that reached the max rows limit
    If newItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(newItem)

    'apply client side filtering parameter list that matches master data row fields (use shared master data)
    Return newItem.ApplyLinq(TaxReturnStatusID_IsOpen, WebUID)

   Finally

    ' This runs on every exit, including the early returns where the hourglass was never shown.
    RENNONOR.HideDALHourGlass?.Invoke()

   End Try

  End Function

 End Class

End Namespace
