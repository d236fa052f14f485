Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent
Imports Microsoft.Data
Namespace DAL.Silos.TaxDependentExpense_SimpleList
''' <summary>
''' Same caching as the List API, with a WebUID row-security check that runs before any cache
''' lookup.
''' </summary>
Public Class API
  'Collection of CacheItems to store each instance of the result sets generated

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

  'Used to identify cache entries attached to the SignalR group
  Friend Property CacheName As String = "TaxDependentExpense_SimpleList"

  'Used to specify credentials to Get data from the backend data store
  Private ReadOnly _appDbCredentials As AppDBCredentials

  'Test for the existence of a cache by searching cache metadata using an ID
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one entry carries this ID.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
    End Get
  End Property

  'Constructor
  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  'Gets data and stores it in cache
  Public Function [Get](
    Optional TaxReturnID As Nullable(Of Int32) = Nothing,
    Optional WebUID As Integer? = Nothing
  ) As CacheItem

    Dim ciSearch As New CacheItem(TaxReturnID:=TaxReturnID)
    ciSearch.ProcName = "usp_GetTaxDependentExpense_SimpleList"
    ciSearch.RootName = "TaxDependentExpense_SimpleList"
    ciSearch.RootDisplayName = "TaxDependentExpense_SimpleList"
    Dim strUser As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now

    Try

      'Do we have a WebUID?
      'This parameter instructs the Get() method (acting as a Service) to return only the records for
      'which the requesting account has rights to view. If the WebUID is omitted in the call, and
      'the RowSecurity setting is on, an empty cache object is returned. This
      'prevents unintended leakage of sensitive content.
      If RENNONOR.IsRowSecurity AndAlso Not (WebUID IsNot Nothing) Then
        ' This return comes before the cache search, so cached rows never reach a caller that gave
        ' no WebUID.
        ciSearch.Finalise(, , , , , True)
        Return ciSearch
      End If

      'Get the User Details
      If WebUID IsNot Nothing Then
        ' Runs whenever a WebUID is given, even with row security off. A failed lookup returns
        ' before the cache is touched.
        Dim ciUser As TELRAREL.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not ciUser.Success Then
          ciSearch.Finalise(strUser,
                            lastExtendedErrorMessage:=ciUser.ExtendedErrorMessage)
          Return ciSearch
        Else
          ' Takes the name from the first user row, and every later Finalise call receives it.
          strUser = ciUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If
      End If

      'Remove any expired caches
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
      Next

      'Search the cache list for the most recent cache entry
      For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        ' Both branches match on TaxReturnID alone, and the entry that expires last wins.
        If item.IsMaxRows Then
          'Only match if the incoming MaxRows setting matches the cached value
        If Not ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For
          ciSearch = item
          Exit For
        Else
          'Not IsMaxRows - match only on the cached value
          If Not ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For
          ciSearch = item
          Exit For
        End If
      Next

      ' MasterData is set before every Add, so a Nothing here means no cached entry matched.
      If ciSearch.MasterData Is Nothing Then

        'Sets the caching values
        ciSearch.CacheItemID = DateTime.Now.Ticks
        'Gets QueryTimeout from the config file
        ciSearch.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(messageDALID:=Constants.Enums.DBProcData.usp_GetTaxDependentExpense_SimpleList)
        'Gets CacheExpiryMins from the config file
        ciSearch.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(messageDALID:=Constants.Enums.DBProcData.usp_GetTaxDependentExpense_SimpleList)
        'Gets MaxRows from the config file
        ciSearch.MaxRows = RENNONOR.DataLayer.GetMaxRows(messageDALID:=Constants.Enums.DBProcData.usp_GetTaxDependentExpense_SimpleList)

        'Set up the db connection
        Dim oConnection As New Connection
        Dim sqlComm As SqlClient.SqlCommand
        Dim sqlDA As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim intTS As Long = DateTime.Now.Ticks

        'Show the hourglass is set (standard DML can take a while..)
        ciSearch.Parameters = ciSearch.SQLParameters

        ' The hourglass is shown only when querying, and the outer Finally always hides it.
        Try
          RENNONOR.ShowDALHourGlass?.Invoke
          'Open the connection
          If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                      _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(oConnection.ConnectionError)
          Else
            'Set up command object
            sqlComm = New SqlClient.SqlCommand
            sqlComm.Connection = oConnection.Conn
            sqlComm.CommandType = CommandType.StoredProcedure
            sqlComm.CommandTimeout = ciSearch.QueryTimeout
            sqlComm.CommandText = ciSearch.ProcName
            sqlComm.Parameters.AddRange(ciSearch.SQLParameters.ToArray)

            'Set up the data adapter
            sqlDA.SelectCommand = sqlComm
            dt.BeginLoadData()
            sqlDA.Fill(dt)
            dt.EndLoadData()

            'Check MaxRows and trim the DataTable if necessary
            Dim intRows = dt.Rows.Count
            ' A Nothing MaxRows skips the trim. Example: with MaxRows 500, a 620-row result keeps
            ' the first 500 rows and sets IsMaxRows.
            If intRows > ciSearch.MaxRows Then
              ciSearch.IsMaxRows = True
              dt = dt.AsEnumerable().Take(ciSearch.MaxRows.Value).CopyToDataTable
            End If

            'Cache the result
            ciSearch.MasterData = dt
            ' A failed query never reaches Add, so it is not cached and the next call retries.
            CacheItemList.Add(ciSearch)
            ciSearch.Finalise(strUser, intTS)

          End If
        Catch ex As SqlClient.SqlException
          ' SQL errors and other errors go to different Finalise arguments.
          ciSearch.Finalise(strUser, intTS, , , ex)
        Catch ex As Exception
          ciSearch.Finalise(strUser, intTS, , ex)
        Finally
          'Close the connection
          If oConnection IsNot Nothing Then
            oConnection.CloseConn()
          End If
          oConnection.Dispose()
          sqlDA.Dispose()
        End Try

        ' A failed fetch returns here, so neither the MaxRows handler nor ApplyLinq runs.
        If Not ciSearch.Success Then Return ciSearch

      End If

      'Before we return anything, compare the MaxRows attribute with the retrieved MasterData.
      'If we have breached the rowcount set for the cacheitem, raise the flag for the UI to find out.
      If ciSearch.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(ciSearch)
      End If

      ' The MaxRows handler above has already seen the unfiltered item. The caller gets the result
      ' of ApplyLinq with WebUID.
      Return ciSearch.ApplyLinq(WebUID)

    Finally
      'Hide the Hourglass
      RENNONOR.HideDALHourGlass?.Invoke
    End Try
    
  End Function

End Class
End Namespace
