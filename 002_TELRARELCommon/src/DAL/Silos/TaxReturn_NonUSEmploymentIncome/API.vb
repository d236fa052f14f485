' Serves non-US employment income rows for a tax return from a stored procedure, keeping loaded
' results in a cache shared by all calls on one API instance. Get first applies the row-security
' and user-lookup checks, then sweeps expired items. It then reuses a cached item with the same
' TaxReturnID, or loads a new one with the connection details given to the constructor. Every call
' that reaches data returns the result of ApplyLinq, a new item with its own table, so callers
' never hold the cached item itself. Optional hourglass and max-rows handlers on RENNONOR are
' invoked around the work.
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_NonUSEmploymentIncome

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        
        ''' <summary>
        ''' Shared by every Get on this instance. BlockingCollection allows concurrent TryTake and
        ''' Add, which the stale-cache sweep relies on.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TaxReturn_NonUSEmploymentIncome"

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        
        ''' <summary>
        ''' True only when exactly one cached item carries this ID; no match or duplicates give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Dim r = (From item In CacheItemList Where item.CacheItemID = id).Count
                Return r = 1
            End Get
        End Property
    
        Public Function [Get](
		Optional ByVal TaxReturnID As System.Nullable(Of Integer) = Nothing, 
		Optional ByVal WebUID As System.Nullable(Of Integer) = Nothing) As CacheItem
        
              Dim retItem As New CacheItem(TaxReturnID) With _
              {
                .ProcName = "usp_GetTaxReturn_NonUSEmploymentIncome",
                .RootName = "TaxReturn_NonUSEmploymentIncome",
                .RootDisplayName = "TDO"
              }
              
              Dim compositeUsername As String = Nothing
              
              ' Recorded at the start of every call, before any check can return early.
              RENNONOR.LastActivityDateTime = Date.Now
              
              Try
              
                  ' With row security on, a call without a web user gets back an item finalised
                  ' with only the last flag set, without touching cache or database.
                  If RENNONOR.IsRowSecurity AndAlso (Not WebUID.HasValue) Then
                      retItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                      Return retItem
                  End If
                      
                  If WebUID.HasValue Then
                      Dim cr As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                          
                      ' A failed user lookup ends the call, passing its extended error message on
                      ' in the returned item.
                      If Not cr.Success Then
                            
                          retItem.Finalise(compositeUsername, Nothing, cr.ExtendedErrorMessage, Nothing, Nothing, False)
                          Return retItem
                            
                      End If
                          
                      ' Takes the composite username from the lookup's first row, so that row must
                      ' exist. Any exception here reaches the caller, since the outer Try has only
                      ' a Finally.
                      compositeUsername = cr.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                          
                  End If
              
                  'Remove any stale cache
                  
                      For n = 1 To CacheItemList.Count
                          ' Each pass takes one item and puts it back only if it has not expired.
                          ' The loop runs for the count read at its start, so with three items of
                          ' which one has expired, two remain afterwards.
                          Dim taken As CacheItem = Nothing
                          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                      Next
                          
                  'Get from Cache
                  
                      For Each cached As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                      
                        ' Truncated or not, a cached item is reused only when its TaxReturnID
                        ' exactly matches the request; items are tried latest-expiry first.
                        If cached.IsMaxRows Then
                        
                          If GeneralHelpers.ExactMatch(cached.TaxReturnID, TaxReturnID) Then
                          
                            retItem = cached
                            Exit For
                          
                          Else
                          
                            Continue For
                          
                          End If
                        
                        Else
                        
                          If GeneralHelpers.ExactMatch(cached.TaxReturnID, TaxReturnID) Then
                          
                            retItem = cached
                            Exit For
                          
                          End If
                        
                        End If
                    
                      Next
          
                  'Get from Database
                  
                  If retItem.MasterData Is Nothing Then
        
                    ' The tick count at load time becomes the item's ID, which CacheExists looks
                    ' up.
                    retItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache expiry and row limit are each read per stored procedure from
                    ' the data layer's settings.
                    retItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSEmploymentIncome)
                    retItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSEmploymentIncome)
                    retItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_NonUSEmploymentIncome)
        
                    Dim conn As New Framework.Connection
                    Dim sqlCmd As SqlCommand
                    Dim sqlAdapt As New SqlDataAdapter
                    Dim dtb As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks
              
                    retItem.Parameters = retItem.SQLParameters
                    
                        Try
                        
                            ' Invoked only if a handler is set; the matching hide call sits in the
                            ' outer Finally so it runs on every exit.
                            RENNONOR.ShowDALHourGlass?.Invoke()
              
                            ' A failed open becomes an exception carrying the connection error,
                            ' which the general Catch below records in the item.
                            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
        
                            sqlCmd = New SqlCommand
                            sqlCmd.Connection = conn.Conn
                            sqlCmd.CommandType = CommandType.StoredProcedure
                            sqlCmd.CommandTimeout = retItem.QueryTimeout
                            sqlCmd.CommandText = retItem.ProcName
                            ' SQLParameters is read again here, so the command gets a list rebuilt
                            ' through ParameterHelper rather than the list stored in Parameters
                            ' above.
                            sqlCmd.Parameters.AddRange(retItem.SQLParameters.ToArray)
                            sqlAdapt.SelectCommand = sqlCmd
                            
                            ' Suspends notifications, index maintenance and constraints while Fill
                            ' loads the rows.
                            dtb.BeginLoadData()
                            sqlAdapt.Fill(dtb)
                            dtb.EndLoadData()
                        
                            Dim rc As Integer = dtb.Rows.Count
                            ' If MaxRows is Nothing the comparison yields Nothing and no
                            ' truncation happens. With MaxRows 500 and 620 rows returned,
                            ' IsMaxRows is set and only the first 500 rows are kept.
                            If rc > retItem.MaxRows Then
                            
                                retItem.IsMaxRows = True
                                dtb = dtb.AsEnumerable.Take(retItem.MaxRows.Value).CopyToDataTable
                              
                            End If
                            
                            ' The stored table is the possibly truncated one, and the item enters
                            ' the cache before Finalise runs.
                            retItem.MasterData = dtb
                        
                            'Serve
                            CacheItemList.Add(retItem)
                            retItem.Finalise(compositeUsername, startTicks, Nothing, Nothing, Nothing, False)
                        
                        Catch ex As SqlException
                                            
                            ' SQL errors go in the fifth Finalise argument and all other errors in
                            ' the fourth; startTicks is passed on every path.
                            retItem.Finalise(compositeUsername, startTicks, Nothing, Nothing, ex, False)
                        
                        Catch ex As Exception
                            
                            retItem.Finalise(compositeUsername, startTicks, Nothing, ex, Nothing, False)
                        
                        Finally
                        
                            ' Runs whether or not the query succeeded, closing and disposing the
                            ' connection and disposing the adapter.
                            If conn IsNot Nothing Then conn.CloseConn()
                            conn.Dispose()
                            sqlAdapt.Dispose()
                        
                        End Try
                                
                    'Abort if error
                    
                    If Not retItem.Success Then
                      ' A failed load is returned as it is, without ApplyLinq.
                      Return retItem
                    
                    End If
                    
                  End If
                  
                  If retItem.IsMaxRows Then
                    
                    ' Raised for truncated items whether they were just loaded or found in the
                    ' cache.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(retItem)
                    
                  End If
        
                  'Apply Linq
                  'Return
                  Return retItem.ApplyLinq(WebUID)
                  
                Finally
                    ' Runs on every exit, including the early returns above.
                    RENNONOR.HideDALHourGlass?.Invoke()
                End Try
          
        End Function
        
    End Class
    
End Namespace
