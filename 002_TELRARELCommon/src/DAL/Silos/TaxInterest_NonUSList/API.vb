Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxInterest_NonUSList
  ''' <summary>
  ''' Data access for the non-US interest list of a tax return. Results are cached in CacheItemList
  ''' by TaxReturnID and reused until they expire.
  ''' </summary>
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxInterest_NonUSList"
    
    Default Public ReadOnly Property CacheExists(id as long) as Boolean
      Get  
        ' True only when exactly one cached item has this id. Ids are taken from
        ' DateTime.Now.Ticks when a fetch starts.
        Return (From item In CacheItemList where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
    
    ''' <summary>
    ''' On a cache hit the cached instance itself is returned, so every caller shares its
    ''' MasterData.
    ''' </summary>
    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem
      
      'Get the latest entry from the Cache, having filtered the complete Cache down
      Dim result As New CacheItem(TaxReturnID)
      result.ProcName = "usp_GetTaxInterest_NonUSList"
      result.RootName = "TaxInterest_NonUSList"
      result.RootDisplayName = "TaxInterest_NonUSList"
      Dim usercode As String = Nothing
      
      RENNONOR.LastActivityDateTime = Now()
      
      Try
        
        'Tidy up the CacheItemList - remove any items that have expired.
        'Defaults to run for *all* calls to the GET.  Comment out if you only
        'want the cache cleaned out during calls for specific data sets.
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now() Then CacheItemList.Add(taken)
        Next
        
        'Now recycled latest cache item from list, if not found then create a new Cache
        'based on the provided parameters already set above.
        For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
          ' Items are checked newest expiry first, so the most recently cached match wins. A
          ' capped item is reused like a full one and keeps its IsMaxRows flag.
          If item.IsMaxRows Then
            If ExactMatch(item.TaxReturnID, TaxReturnID) Then
              'Matched on parameters so use this Cache Item
              result = item
              Exit For
            Else
              'Not matched on parameters so skip this Cache Item
              Continue For
            End If
          Else 'Cache Item has ALL ROWS
            If ExactMatch(item.TaxReturnID, TaxReturnID) Then
              'Matched on parameters so use this Cache Item
              result = item
              Exit For
            Else
              'Not matched on parameters so skip this Cache Item
              Continue For
            End If
          End If
        Next
      
      
        ' MasterData is only set on items that were fetched and cached, so Nothing here means no
        ' match was found.
        If result.MasterData IsNot Nothing Then
          'Item found so Cache List not needed afterall
        Else
          'No Cache item found, so execute proc
          
          'Defaults
          result.CacheItemID = DateTime.Now.Ticks
          ' All three lookups use the same id, and their values are read fresh for each new fetch.
          result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxInterest_NonUSList)
          result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxInterest_NonUSList)
          result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxInterest_NonUSList)
          
           
          'Preare the data request
          Dim DB As New Connection()
          Dim scmd As SqlCommand
          Dim sda As New SqlDataAdapter()
          Dim MasterDataTable As New DataTable()
          Dim startMs As Long = DateTime.Now.Ticks
          ' SQLParameters builds new parameter objects on each read, so Parameters and the command
          ' each get their own set.
          result.Parameters = result.SQLParameters
          Try
            
            RENNONOR.ShowDALHourGlass?.Invoke()
                        
            'Open connection
            If Not DB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              ' Throwing here sends the connection error to the general handler, so it reaches
              ' Finalise instead of escaping.
              Throw New Exception(DB.ConnectionError)
            End If
    
            
            'Call stored procedure...
            scmd = New SqlCommand()
            scmd.Connection = DB.Conn
            scmd.CommandType = CommandType.StoredProcedure
            scmd.CommandTimeout = result.QueryTimeout
            scmd.CommandText = result.ProcName
            scmd.Parameters.AddRange(result.SQLParameters.ToArray())
            sda.SelectCommand = scmd
            
            
            ' BeginLoadData suspends notifications, index upkeep and constraints during Fill.
            ' EndLoadData checks the constraints afterwards.
            MasterDataTable.BeginLoadData()
            sda.Fill(MasterDataTable)
            MasterDataTable.EndLoadData()
            
            'Check if rowcount is MAXROWS number of rows
            If MasterDataTable.Rows.Count > result.MaxRows Then
              'Yes, so apply MAXROWS
              result.IsMaxRows = True
              ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
              ' IsMaxRows is set.
              MasterDataTable = (From row In MasterDataTable Take result.MaxRows).CopyToDataTable()
            End If
            
            'Build MASTERDATA and add the item to the Cache
            result.MasterData = MasterDataTable
            ' Only a successful Fill gets this far, so failed fetches are never cached.
            CacheItemList.Add(result)
            
            result.Finalise(usercode, startMs)
                                              
                       
          Catch ex As SqlException
            ' A SqlException goes into a different Finalise argument than other exceptions, which
            ' keeps database errors apart.
            result.Finalise(usercode, startMS, nothing, nothing, ex)
          Catch ex As Exception
            result.Finalise(usercode, startMS, nothing, ex)
          Finally
            DB?.CloseConn()
            DB.Dispose()
            sda?.Dispose()
          End Try
                    
          
          ' A failed fetch returns here, without the max-rows handler.
          If Not result.Success Then
            Return result
          End If
          
        End If
        
        If result.IsMaxRows Then
          ' This runs each time a capped item is returned, from the cache or freshly fetched.
          RENNONOR.HandleDALIsMaxRows?.Invoke(result)
        End If
        
        
        Return result
      
      Finally
        ' This runs on every exit, including cache hits where the hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()  
      End Try
          
    End Function
  End Class
End Namespace
