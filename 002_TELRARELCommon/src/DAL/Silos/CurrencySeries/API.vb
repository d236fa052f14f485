' Reads, saves and deletes currency series through stored procedures, keeping read results in an
' in-memory cache. Get purges expired items, then looks for a cached item whose key covers the
' request, and only on a miss runs usp_GetCurrencySeries and stores the rows. Every Get that gets
' past its fetch step returns ApplyLinq's filtered copy rather than the cached item itself. Save
' and Delete each run one procedure, report the outcome through Finalise, and then clear the
' shared CurrencySeries cache. The hourglass callbacks bracket each public call.
Imports Microsoft.Data.SqlClient
Imports System.Data.SqlDbType

Namespace DAL.Silos.CurrencySeries
  Public Class API

#Region "Private Fields"
    ''' <summary>
    ''' Connection details used by every OpenConn call in this class; set once by the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
#End Region

#Region "Properties"
    ''' <summary>
    ''' Thread-safe store of cached result sets. Its default queue ordering lets Get cycle through
    ''' the items front to back when purging.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "CurrencySeries"
#End Region

#Region "Indexers"
    ''' <summary>
    ''' True only when exactly one cached item carries the ID, so both no match and duplicate IDs
    ''' give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Get Proc (2 Params)"
    ''' <summary>
    ''' Both keys are optional, and Nothing means no restriction on that column.
    ''' </summary>
    Public Function [Get](Optional CurrencyID As Integer? = Nothing,
                        Optional ExchangeRateSourceID As Integer? = Nothing) As CacheItem

      ' Starts as the request key with no MasterData. It stays that way unless a cache hit
      ' replaces it, which the miss test below relies on.
      Dim oCacheItem As New CacheItem(CurrencyID, ExchangeRateSourceID)
      oCacheItem.ProcName = "usp_GetCurrencySeries"
      oCacheItem.RootName = "CurrencySeries"
      oCacheItem.RootDisplayName = "CurrencySeries"

      Dim cacheError As String = Nothing

      ' Recorded on every call, whether or not the cache answers it.
      Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try

        'Remove any expired items
        For n = 1 To CacheItemList.Count
          ' Taking from the front and re-adding at the back, Count times, visits each item once.
          ' Items whose ExpiryDateTime is not after now are simply not put back.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        'Look for most recent matching cache item
        For Each Item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

#Region "Indexing"
          ' Items are tried latest expiry first, and the first acceptable one wins. A truncated
          ' item can only serve the exact same key pair, because rows beyond MaxRows are missing
          ' from it.
          If Item.IsMaxRows Then
            'CACHE IS MAX ROWS
            'Check for an exact match
            If Not Helpers.GeneralHelpers.ExactMatch(Item.CurrencyID, CurrencyID) OrElse
                      Not Helpers.GeneralHelpers.ExactMatch(Item.ExchangeRateSourceID, ExchangeRateSourceID) Then
              Continue For
            Else
              'EXACT MATCH
              oCacheItem = Item
              Exit For
            End If
          Else
            'CACHE IS COMPLETE
            If Item.CurrencyID IsNot Nothing AndAlso Not Helpers.GeneralHelpers.ExactMatch(Item.CurrencyID, CurrencyID) Then
              ' A complete item with a Nothing key holds every value for that key, so it covers
              ' any request on it. For example, cached (Nothing, 3) serves a request for (5, 3),
              ' and ApplyLinq then narrows it to currency 5.
              Continue For
            End If
            If Item.ExchangeRateSourceID IsNot Nothing AndAlso Not Helpers.GeneralHelpers.ExactMatch(Item.ExchangeRateSourceID, ExchangeRateSourceID) Then
              Continue For
            End If
            'VALUES ARE CONTAINED IN CACHE
            oCacheItem = Item
            Exit For
          End If
#End Region

        Next

        ' Items enter the list only after their MasterData is set, so a hit always has it and
        ' Nothing here means a miss.
        If oCacheItem.MasterData Is Nothing Then 'No matching cache item exists
          ' Creation ticks serve as the ID that CacheExists looks up; two misses in the same tick
          ' would share one.
          oCacheItem.CacheItemID = Date.Now.Ticks
          oCacheItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCurrencySeries)
          oCacheItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCurrencySeries)
          oCacheItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCurrencySeries)

          'EXECUTE

          Dim oConnection As New DAL.Framework.Connection
          Dim oSqlCommand As SqlCommand
          Dim oSqlDataAdapter As New SqlDataAdapter
          Dim oDataTable As New DataTable
          Dim executionStartTicks As Long = Date.Now.Ticks
          oCacheItem.Parameters = oCacheItem.SQLParameters

          Try
            Helpers.RENNONOR.ShowDALHourGlass?.Invoke

            If oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              oSqlCommand = New SqlCommand With {
                .Connection = oConnection.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = oCacheItem.QueryTimeout,
                .CommandText = oCacheItem.ProcName
              }
              ' Each read of SQLParameters builds new SqlParameter objects, so the command gets
              ' its own set, separate from the list kept in Parameters.
              oSqlCommand.Parameters.AddRange(oCacheItem.SQLParameters.ToArray)

              oSqlDataAdapter.SelectCommand = oSqlCommand
              ' BeginLoadData suspends notifications, index maintenance and constraint checks
              ' while Fill loads the rows.
              oDataTable.BeginLoadData()
              oSqlDataAdapter.Fill(oDataTable)
              oDataTable.EndLoadData()

              'Validate number of rows returned
              Dim iRowCount As Integer = oDataTable.Rows.Count

              ' Over-limit results are cut to the first MaxRows rows and flagged. For example,
              ' MaxRows 500 with 620 rows returned keeps 500 and sets IsMaxRows to True, which
              ' limits later reuse to exact key matches.
              If iRowCount > oCacheItem.MaxRows Then
                oCacheItem.IsMaxRows = True
                oDataTable = (From itm In oDataTable Take oCacheItem.MaxRows).CopyToDataTable
              End If

              oCacheItem.MasterData = oDataTable

              ' Only a fetch that filled the table without throwing reaches this point, so rows
              ' are cached before Finalise reports the outcome.
              CacheItemList.Add(oCacheItem)

              oCacheItem.Finalise(cacheError, executionStartTicks, Nothing, Nothing, Nothing, False)
            Else
              ' A connection failure goes through the general handler below, so Finalise reports
              ' it like any other error.
              Throw New Exception(oConnection.ConnectionError)
            End If
          Catch eSQL As SqlException
            oCacheItem.Finalise(cacheError, executionStartTicks, Nothing, Nothing, eSQL, False)
          Catch ex As Exception
            oCacheItem.Finalise(cacheError, executionStartTicks, Nothing, ex, Nothing, False)
          Finally
            ' Runs on success and failure alike, releasing the connection and adapter created for
            ' this fetch.
            If oConnection IsNot Nothing Then oConnection.CloseConn()
            oConnection.Dispose()
            oSqlDataAdapter.Dispose()
          End Try

          ' When Success, as Finalise leaves it, is false, the unfiltered item is returned as is,
          ' skipping the max-rows callback and filtering.
          If Not oCacheItem.Success Then Return oCacheItem
        End If

        If oCacheItem.IsMaxRows Then
          ' Receives the unfiltered item, whether just fetched or taken from the cache, before it
          ' is narrowed.
          Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(oCacheItem)
        End If


        ' ApplyLinq builds a new table, so changes to the returned data do not touch the cached
        ' MasterData.
        Return oCacheItem.ApplyLinq(CurrencyID, ExchangeRateSourceID)
      Finally
        ' Runs on every exit, including cache hits where the hourglass was never shown.
        Helpers.RENNONOR.HideDALHourGlass?.Invoke
      End Try
    End Function
#End Region

#Region "Save"
    ''' <summary>
    ''' Runs usp_SaveCurrencySeries once and returns the ProcResult filled in by Finalise. Database
    ''' and connection errors are recorded there rather than thrown, though errors while building
    ''' the parameters still propagate.
    ''' </summary>
    Public Function Save(CurrencyID As Integer?, CurrencySeriesID As Integer?, CurrencySeriesName As String, ExchangeRateSourceID As Integer?) As DAL.Framework.ProcResult
      Dim params As New List(Of SqlParameter)
      Dim saveError As String = Nothing

      Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CurrencyID", Int, ParameterDirection.Input, CurrencyID))
        ' InputOutput: the given ID goes in, and the procedure's value comes back through the same
        ' parameter.
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CurrencySeriesID", Int, ParameterDirection.InputOutput, CurrencySeriesID))
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CurrencySeriesName", VarChar, ParameterDirection.Input, CurrencySeriesName))
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExchangeRateSourceID", Int, ParameterDirection.Input, ExchangeRateSourceID))

        Dim oProcResult As New DAL.Framework.ProcResult With {
          .ProcName = "usp_SaveCurrencySeries",
          .RootName = "CurrencySeries",
          .Parameters = params,
          .ProcType = DAL.Constants.Enums.ProcType.SAVE
        }

        Helpers.RENNONOR.ShowDALHourGlass?.Invoke

        Dim oConnection As New DAL.Framework.Connection
        Dim oSqlCommand As SqlCommand
        Dim executionStartTicks As Long = Date.Now.Ticks
        Try

          If oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            oSqlCommand = New SqlCommand With {
                .Connection = oConnection.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveCurrencySeries),
                .CommandText = oProcResult.ProcName
              }
            oSqlCommand.Parameters.AddRange(params.ToArray)

            oSqlCommand.ExecuteNonQuery()

            ' A DBNull output counts as a failure and is reported through the general handler.
            If oSqlCommand.Parameters("@CurrencySeriesID").Value Is DBNull.Value Then
              Throw New Exception("No value was returned for CurrencySeriesID")
            Else
              oProcResult.ReturnValue = oSqlCommand.Parameters("@CurrencySeriesID").Value
            End If

            oProcResult.Finalise(saveError, executionStartTicks, Nothing, Nothing, Nothing, False)
          Else
            Throw New Exception(oConnection.ConnectionError)
          End If
        Catch eSQL As SqlException
          oProcResult.Finalise(saveError, executionStartTicks, Nothing, Nothing, eSQL, False)
        Catch ex As Exception
          oProcResult.Finalise(saveError, executionStartTicks, Nothing, ex, Nothing, False)
        Finally
          'Expire expired cache
          CacheExpiry.ExpireSaveRelatedCache()

          ' Reached after the shared CurrencySeries cache has been cleared, on failure as well as
          ' success, so the next Get on that instance finds nothing cached.
          If oConnection IsNot Nothing Then oConnection.CloseConn()
          oConnection.Dispose()
        End Try


        ' Returned on failure too, carrying whatever Finalise recorded.
        Return oProcResult
      Finally
        Helpers.RENNONOR.HideDALHourGlass?.Invoke
      End Try

    End Function
#End Region

#Region "Delete"
    ''' <summary>
    ''' Follows the same sequence as Save, but with no output parameter. It runs
    ''' usp_DeleteCurrencySeries, reports through Finalise, then clears the shared CurrencySeries
    ''' cache whatever the outcome.
    ''' </summary>
    Public Function Delete(CurrencySeriesID As Integer?) As DAL.Framework.ProcResult
      Dim params As New List(Of SqlParameter)
      Dim deleteError As String = Nothing

      Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try
        params.Add(DAL.Helpers.ParameterHelper.CreateParameter("CurrencySeriesID", Int, ParameterDirection.Input, CurrencySeriesID))

        Dim oProcResult As New DAL.Framework.ProcResult With {
          .ProcName = "usp_DeleteCurrencySeries",
          .RootName = "CurrencySeries",
          .Parameters = params,
          .ProcType = DAL.Constants.Enums.ProcType.DELETE
        }

        Helpers.RENNONOR.ShowDALHourGlass?.Invoke

        Dim oConnection As New DAL.Framework.Connection
        Dim executionStartTicks As Long = Date.Now.Ticks
        Try

          If oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Dim oSqlCommand As New SqlCommand With {
                .Connection = oConnection.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteCurrencySeries),
                .CommandText = oProcResult.ProcName
              }
            oSqlCommand.Parameters.AddRange(params.ToArray)

            oSqlCommand.ExecuteNonQuery()

            oProcResult.Finalise(deleteError, executionStartTicks, Nothing, Nothing, Nothing, False)
          Else
            Throw New Exception(oConnection.ConnectionError)
          End If
        Catch eSQL As SqlException
          oProcResult.Finalise(deleteError, executionStartTicks, Nothing, Nothing, eSQL, False)
        Catch ex As Exception
          oProcResult.Finalise(deleteError, executionStartTicks, Nothing, ex, Nothing, False)
        Finally
          'Expire expired cache
          CacheExpiry.ExpireDeleteRelatedCache()

          If oConnection IsNot Nothing Then oConnection.CloseConn()
          oConnection.Dispose()
        End Try


        Return oProcResult
      Finally
        Helpers.RENNONOR.HideDALHourGlass?.Invoke
      End Try

    End Function
#End Region

  End Class

End Namespace
