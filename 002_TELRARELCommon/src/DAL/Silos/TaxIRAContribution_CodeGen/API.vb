Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxIRAContribution_CodeGen
''' <summary>
''' Runs usp_GetTaxIRAContribution_CodeGen for a TaxReturnID and keeps the results in CacheItemList
''' until they expire or are cleared.
''' </summary>
Public Class API

#Region "Declarations"

   Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Properties"

   Friend Property CacheItemList() As New BlockingCollection(Of CacheItem)

   Friend Property CacheName() As String = "TaxIRAContribution_CodeGen"

   Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get

         ' Returns False when no entry or more than one entry has this ID.
         Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1

      End Get
   End Property

#End Region

#Region "Constructors"

   Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

   End Sub

#End Region

   ''' <summary>
   ''' IsActive and IsNotActive are not sent to the procedure. Calls that differ only in these flags
   ''' share one cache entry and are filtered in ApplyLinq.
   ''' </summary>
   Public Function [Get](
                        Optional IsActive As Boolean = False,
                        Optional IsNotActive As Boolean = False,
                        Optional TaxReturnID As Integer? = Nothing
                       ) As CacheItem

      ' A new item has no MasterData. If MasterData is still Nothing after the cache search,
      ' nothing matched.
      Dim lCacheItem As New CacheItem(TaxReturnID)

      With lCacheItem
         .ProcName = "usp_GetTaxIRAContribution_CodeGen"           ' Proc Name
         .RootName = "TaxIRAContribution_CodeGen"           ' Root Name
         .RootDisplayName = "TaxIRAContribution_CodeGen"        ' Root Display Name
      End With

      Dim lError As String = Nothing

      ' Remember last data access date
      RENNONOR.LastActivityDateTime = DateTime.Now
      '------------------------------------'

      Try

         '********************************************************************************
         '*  First check cache expiry - remove from the collection if past expiry date   *
         '********************************************************************************
         For n = 1 To CacheItemList.Count
            Dim taken As CacheItem = Nothing
            If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
         Next
         '-------------------------------------------------------------------------------------'

         '******************************************************************************
         '*  Now check cache existence and param match for all returned cache items    *
         '*  making sure the latest cache added is used.                          *
         '******************************************************************************

         For Each lExistingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

            ' Both branches use the same TaxReturnID test, so a truncated IsMaxRows entry is
            ' reused just like a complete one.
            If lExistingItem.IsMaxRows Then
               If GeneralHelpers.ExactMatch(lExistingItem.TaxReturnID, TaxReturnID) Then
                  lCacheItem = lExistingItem
                  Exit For
               End If
            Else
               If GeneralHelpers.ExactMatch(lExistingItem.TaxReturnID, TaxReturnID) Then
                  lCacheItem = lExistingItem
                  Exit For
               End If
            End If

         Next
         '-------------------------------------------------------------------------------------'

         If lCacheItem.MasterData Is Nothing Then
            '******************************************************************************
            '*  Cache does not exist from expiry or param change - so get the new data    *
            '******************************************************************************

            ' Set CacheItem properties
            lCacheItem.CacheItemID = DateTime.Now.Ticks
            ' Timeout, expiry and row limit are all looked up with the same key.
            lCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxIRAContribution_CodeGen)
            lCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxIRAContribution_CodeGen)
            lCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxIRAContribution_CodeGen)
      '------------------------------------'

            Dim lconn As New Connection
            Dim lcmd As SqlCommand
            Dim lDataAdapter As New SqlDataAdapter
            Dim lDataTable As New DataTable
            Dim lStartTime As Long = DateTime.Now.Ticks

            ' Set SQL command parameters
            lCacheItem.Parameters = lCacheItem.SQLParameters
      '------------------------------------'

            Try

               ' Show thee hourglass
               RENNONOR.ShowDALHourGlass?.Invoke()

               ' Open connection to database
               If Not lconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                  ' This is caught by the general handler below. It is recorded on the item like
                  ' any other load error and is not thrown out of Get.
                  Throw New Exception(lconn.ConnectionError)
               End If

               ' Open connection and set CommandTimeout
               lcmd = New SqlCommand() _
               With {.Connection = lconn.Conn, _
                     .CommandType = CommandType.StoredProcedure, _
                     .CommandTimeout = lCacheItem.QueryTimeout, _
                     .CommandText = lCacheItem.ProcName}

               ' Set SQL command parameters
               lcmd.Parameters.AddRange(lCacheItem.SQLParameters.ToArray)
      '------------------------------------'

               ' Execute SQL
               lDataAdapter.SelectCommand = lcmd
               ' BeginLoadData suspends notifications, index maintenance and constraints while
               ' Fill runs. EndLoadData turns them back on.
               lDataTable.BeginLoadData()
               lDataAdapter.Fill(lDataTable)
               lDataTable.EndLoadData()
      '------------------------------------'

               ' Check to see whether the amount of rows returned is greater than the max rows
               If lDataTable.Rows.Count > lCacheItem.MaxRows Then
                  ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
                  ' the item is flagged so HandleDALIsMaxRows is called.
                  lCacheItem.IsMaxRows = True

                  lDataTable = lDataTable.AsEnumerable().
                               Take(lCacheItem.MaxRows).CopyToDataTable()
               End If
      '--------------------------------------------------------------------------------'

               ' Data has been returned
               lCacheItem.MasterData = lDataTable

               ' Only a fully loaded item is added. An exception skips this Add, so a failed load
               ' is never cached.
               CacheItemList.Add(lCacheItem)

               ' Tidy up SpParams and call SP-end to log
               lCacheItem.Finalise(lError, lStartTime, Nothing, Nothing, Nothing, False)
      '-----------------------------------------------'

            Catch lSQLex As SqlException                       ' DB level error (e.g. SQL exception, timeout exception)
               ' Errors are stored on the item through Finalise, not rethrown. Success is checked
               ' after the Finally block.
               lCacheItem.Finalise(lError, lStartTime, Nothing, Nothing, lSQLex, False)

            Catch ex As Exception                              ' Other errors
               lCacheItem.Finalise(lError, lStartTime, Nothing, ex, Nothing, False)

            Finally
               If lconn IsNot Nothing Then
                  lconn.CloseConn()
               End If
               lconn.Dispose()
               lDataAdapter.Dispose()
            End Try
      '--------------------------------------------------------------------------------'

            If Not lCacheItem.Success Then
               ' A failed item is returned as it is and skips both the max-rows callback and
               ' ApplyLinq.
               Return lCacheItem
            End If
      '--------------------------------------------------------------------------------'
            '******************************************************************************
         End If
      '--------------------------------------------------------------------------------'

         If lCacheItem.IsMaxRows Then
            'only call back to user if exists, as we might want to have
            'HandleDALIsMaxRows = null ie. in batch runs we want the program to 
            'handle the call to DAL and not break on errors when changing a variable
            'and there are too many rows
            'if HandleDALIsMaxRows is null then
            'no update to variables will take place in HandleDALIsMaxRows method
            RENNONOR.HandleDALIsMaxRows?.Invoke(lCacheItem)
         End If

         ' Callers get a filtered copy, while the cached entry keeps the full row set for other
         ' flag combinations.
         Return lCacheItem.ApplyLinq(IsActive, IsNotActive)
      '--------------------------------------------------------------------------------'
      Finally

         '-------------------------------------------------------------'
         '                   Hide the hourglass                        '
         '-------------------------------------------------------------'

         RENNONOR.HideDALHourGlass?.Invoke()

         '-------------------------------------------------------------'
      End Try
      '--------------------------------------------------------------------------------'

   End Function

End Class
End Namespace
