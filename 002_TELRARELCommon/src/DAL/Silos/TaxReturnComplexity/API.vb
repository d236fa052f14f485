' Loads tax return complexity rows through a stored procedure, caches them per TaxReturnID filter,
' and saves a complexity override through a second procedure. Get first sweeps expired entries out
' of the shared blocking collection and reuses the newest matching entry. It queries the database
' only when no entry matches, trims oversized results to a row limit and caches only successful
' loads. Save sends both ids, reads the output id back and always expires save-related cache
' afterwards. Both methods stamp LastActivityDateTime and hide the optional hourglass callback in
' a Finally block.
Imports System.Linq
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.DBHelper
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports System.Data.DataTableExtensions
Imports TELRAREL.Common.DAL.Constants

Namespace DAL.Silos.TaxReturnComplexity
Public Class API
   ''' <summary>
   ''' Supplies server, database and login for every connection that Get and Save open.
   ''' </summary>
   Private ReadOnly _appDbCredentials As AppDBCredentials

   ''' <summary>
   ''' Shared cache that Get reads, sweeps and appends to; entries leave it only through the expiry
   ''' sweep.
   ''' </summary>
   Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

   Public Sub New(ByVal appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
   End Sub

   Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
         ' True only when exactly one cached entry has this id, so zero or duplicate matches both
         ' give False; ids are tick counts stamped when Get queries.
         Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
   End Property

   Friend Property CacheName As String = "TaxReturnComplexity"

   Public Function [Get]( _
      Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem

      ' Starts as an empty item carrying only the filter; MasterData staying Nothing after the
      ' search below is what marks a cache miss.
      Dim cacheItem As New CacheItem(TaxReturnID:=TaxReturnID)
      cacheItem.ProcName = "usp_GetTaxReturnComplexity"
      cacheItem.RootName = "TaxReturnComplexity"
      cacheItem.RootDisplayName = "TaxReturnComplexity"

      Dim moreInfo As String = Nothing

      LastActivityDateTime = Date.Now

      Try

         ' Clear any expired entries
         For n = 1 To CacheItemList.Count
            ' Each pass takes one item and re-adds it only if unexpired; with three items and one
            ' expired, three takes leave two.
            Dim taken As CacheItem = Nothing
            If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
         Next

         ' See if there's a non expired entry
         For Each lCacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
            ' Entries are tried newest expiry first, so the first ExactMatch on TaxReturnID wins
            ' and later duplicates are ignored.
            If lCacheItem.IsMaxRows Then
               If lCacheItem.TaxReturnID.ExactMatch(TaxReturnID) Then
                  cacheItem = lCacheItem
                  Exit For
               End If
            Else
               If lCacheItem.TaxReturnID.ExactMatch(TaxReturnID) Then
                  cacheItem = lCacheItem
                  Exit For
               End If
            End If
         Next

         If cacheItem.MasterData Is Nothing Then

            ' Ticks give a new id for each database load, which the indexer then looks up.
            cacheItem.CacheItemID = Date.Now.Ticks
            ' Timeout, expiry and row limit all come from per-procedure settings for
            ' usp_GetTaxReturnComplexity.
            cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetTaxReturnComplexity)
            cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetTaxReturnComplexity)
            cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetTaxReturnComplexity)

            Dim conn As New Connection
            Dim command As SqlCommand
            Dim adapter As New SqlDataAdapter
            Dim data As New DataTable
            Dim callBeganAt As Long = Date.Now.Ticks

            cacheItem.Parameters = cacheItem.SQLParameters

            Try
               RENNONOR.ShowDALHourGlass?.Invoke()

               If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

               command = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
               command.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
               adapter.SelectCommand = command
               data.BeginLoadData()
               adapter.Fill(data)
               data.EndLoadData()

               ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the first
               ' 500 rows are kept.
               If data.Rows.Count > cacheItem.MaxRows Then
                  cacheItem.IsMaxRows = True
                  data = CopyToDataTable(data.AsEnumerable.Take(cacheItem.MaxRows))
               End If

               cacheItem.MasterData = data

               ' Reached only after a successful fill, so failed loads never enter the cache.
               CacheItemList.Add(cacheItem)
               cacheItem.Finalise(moreInfo, callBeganAt)

            Catch SqlEx As SqlException
               cacheItem.Finalise(moreInfo, callBeganAt, sqlEx:=SqlEx)
            Catch ex As Exception
               cacheItem.Finalise(moreInfo, callBeganAt, ex:=ex)
            Finally
               conn?.CloseConn()
               conn.Dispose()
               adapter.Dispose()
            End Try

            ' A failed load returns here, skipping the max-rows handler below.
            If Not cacheItem.Success Then
               Return cacheItem
            End If
         End If

         ' Also runs on cache hits, because IsMaxRows is stored on the cached entry.
         If cacheItem.IsMaxRows Then
            RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
         End If

         Return cacheItem
      Finally
         ' Runs on every exit, including cache hits where the hourglass was never shown.
         RENNONOR.HideDALHourGlass?.Invoke()
      End Try

   End Function


   Public Function Save( _
       ByVal OverrideProjectComplexityID As Integer?, _
       ByVal TaxReturnComplexityID As Integer?) As TELRAREL.Common.DAL.Framework.ProcResult

      Dim param As New List(Of SqlParameter)
      Dim moreInfo As String = Nothing
      LastActivityDateTime = Date.Now

      Try

         param.Add(ParameterHelper.CreateParameter("OverrideProjectComplexityID", SqlDbType.Int, ParameterDirection.Input, OverrideProjectComplexityID))
         ' InputOutput lets the procedure send back the saved id, which is read back below.
         param.Add(ParameterHelper.CreateParameter("TaxReturnComplexityID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnComplexityID))

         Dim procResult As New ProcResult With {.ProcName = "usp_SaveTaxReturnComplexity", .RootName = "TaxReturnComplexity", .Parameters = param, .ProcType = Constants.Enums.ProcType.SAVE}

         RENNONOR.ShowDALHourGlass?.Invoke()

         Dim conn As New Connection
         Dim command As SqlCommand
         Dim callBeganAt As Long = Date.Now.Ticks

         Try

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

            command = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveTaxReturnComplexity), .CommandText = procResult.ProcName}
            command.Parameters.AddRange(param.ToArray)
            command.ExecuteNonQuery()

            ' A DBNull output becomes an exception that the catch below records in procResult
            ' instead of propagating.
            If command.Parameters("@TaxReturnComplexityID").Value Is DBNull.Value Then Throw New Exception("No value was returned for TaxReturnComplexityID")
            procResult.ReturnValue = CType(command.Parameters("@TaxReturnComplexityID").Value, Integer?)

            ' Outside the web build, records that this procedure's data changed so web caches can
            ' expire.
            If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_SaveTaxReturnComplexity)
            procResult.Finalise(moreInfo, callBeganAt)

         Catch SqlEx As SqlException
            procResult.Finalise(moreInfo, callBeganAt, sqlEx:=SqlEx)
         Catch ex As Exception
            procResult.Finalise(moreInfo, callBeganAt, ex:=ex)
         Finally
            ' In Finally, so related cache is expired even when the save failed.
            CacheExpiry.ExpireSaveRelatedCache()
            conn?.CloseConn()
            conn.Dispose()
         End Try

         ' Callers must inspect procResult, since database and connection errors are captured by
         ' Finalise rather than thrown.
         Return procResult
      Finally
         RENNONOR.HideDALHourGlass?.Invoke()
      End Try

   End Function
End Class
End Namespace
