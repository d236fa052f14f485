Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxInterest_NonUSSimpleList
  ''' <summary>
  ''' This works like the full list, but the returned rows are cut down to the clients the WebUID
  ''' may see. The cache itself holds unfiltered rows shared by all users.
  ''' </summary>
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxInterest_NonUSSimpleList"
    
    Default Public ReadOnly Property CacheExists(id as long) as Boolean
      Get  
        Return (From item In CacheItemList where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
    
    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
      
      'Get the latest entry from the Cache, having filtered the complete Cache down
      Dim result As New CacheItem(TaxReturnID)
      result.ProcName = "usp_GetTaxInterest_NonUSSimpleList"
      result.RootName = "TaxInterest_NonUSSimpleList"
      result.RootDisplayName = "TaxInterest_NonUSSimpleList"
      Dim usercode As String = Nothing
      
      RENNONOR.LastActivityDateTime = Now()
      
      Try
        
        'Security
        If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          ' With row security on, a call without WebUID returns no data before any cache or
          ' database access.
          result.Finalise(nothing,nothing,nothing,nothing,nothing,True)
          Return result
        End If
        
        If WebUID.HasValue Then
          ' A failed user lookup returns its error message without touching the cache.
          Dim dbUserResult As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not dbUserResult.Success Then 
            result.Finalise(usercode,nothing,dbUserResult.ExtendedErrorMessage)
            Return result
          End If
          ' This reads the first row, so a successful lookup is expected to have at least one row.
          ' usercode is passed to every Finalise below.
          usercode = dbUserResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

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
          ' Only TaxReturnID is matched, not WebUID. Row security is applied afterwards by
          ' ApplyLinq on the shared item.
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
      
      
        If result.MasterData IsNot Nothing Then
          'Item found so Cache List not needed afterall
        Else
          'No Cache item found, so execute proc
          
          'Defaults
          result.CacheItemID = DateTime.Now.Ticks
          ' All three lookups use the same id, and their values are read fresh for each new fetch.
          result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxInterest_NonUSSimpleList)
          result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxInterest_NonUSSimpleList)
          result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxInterest_NonUSSimpleList)
          
           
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
            
            
            MasterDataTable.BeginLoadData()
            sda.Fill(MasterDataTable)
            MasterDataTable.EndLoadData()
            
            'Check if rowcount is MAXROWS number of rows
            If MasterDataTable.Rows.Count > result.MaxRows Then
              'Yes, so apply MAXROWS
              result.IsMaxRows = True
              ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept before any
              ' client filtering.
              MasterDataTable = (From row In MasterDataTable Take result.MaxRows).CopyToDataTable()
            End If
            
            'Build MASTERDATA and add the item to the Cache
            result.MasterData = MasterDataTable
            ' The cached item holds every row for the return. Callers only ever get a filtered
            ' copy.
            CacheItemList.Add(result)
            
            result.Finalise(usercode, startMs)
                                              
                       
          Catch ex As SqlException
            result.Finalise(usercode, startMS, nothing, nothing, ex)
          Catch ex As Exception
            result.Finalise(usercode, startMS, nothing, ex)
          Finally
            DB?.CloseConn()
            DB.Dispose()
            sda?.Dispose()
          End Try
                    
          
          ' A failed fetch is returned as it is, without going through ApplyLinq.
          If Not result.Success Then
            Return result
          End If
          
        End If
        
        If result.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(result)
        End If
        
        
        'Apply Linq
        Return result.ApplyLinq(WebUID)
      
      Finally
        ' This runs on every exit, including the early security returns.
        RENNONOR.HideDALHourGlass?.Invoke()  
      End Try
          
    End Function
  End Class
End Namespace
