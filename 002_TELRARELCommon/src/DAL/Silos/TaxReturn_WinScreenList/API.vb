Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Security

Namespace DAL.Silos.TaxReturn_WinScreenList
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxReturn_WinScreenList"

  Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
    Get
      ' True only when exactly one cached entry has this ID; two entries created in the same tick
      ' would make it False.
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  ''' <summary>
  ''' Constructor
  ''' </summary>
  ''' <param name="appDbCredentials"></param>
  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Get the TaxReturn_WinScreenList master data and cache it
  ''' </summary>
  ''' <returns></returns>
  Public Function [Get](
     Optional TaxReturnID As Int32? = Nothing,
     Optional QuestionID As Int32? = Nothing) As CacheItem ' Params must be in same order as WHERE clause comparison in SP and the same as the INDEXING columns on the SE Table

    ' 1. Get Master data for TaxReturn_WinScreenList from cache if it exists
    Dim result As CacheItem
    Dim item As CacheItem = New CacheItem(TaxReturnID, QuestionID)
    item.ProcName = "usp_GetTaxReturn_WinScreenList"
    item.RootName = "TaxReturn_WinScreenList"
    item.RootDisplayName = "TDO"
    Dim ex As String = Nothing

    ' refresh app last activity datetime
    RENNONOR.LastActivityDateTime = Date.Now

    Try

      ' Purge old items from cache list
      For n = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      ' Attempt to retrieve lookup from cache
      For Each itemInCache In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)

        ' Entries are scanned newest expiry first. A truncated entry matches only the exact same
        ' TaxReturnID and QuestionID, since its missing rows could belong to any question.
        If itemInCache.IsMaxRows Then
          If Not GeneralHelpers.ExactMatch(itemInCache.TaxReturnID, TaxReturnID) OrElse Not GeneralHelpers.ExactMatch(itemInCache.QuestionID, QuestionID) Then
            Continue For
          Else
            item = itemInCache
            Exit For
          End If
        Else
          ' cache is not datatype MaxRows
          If GeneralHelpers.ExactMatch(itemInCache.TaxReturnID, TaxReturnID) Then
            ' An untruncated entry cached without a QuestionID holds every question for the
            ' return, so it can serve any QuestionID; ApplyLinq narrows it afterwards.
            If Not itemInCache.QuestionID.HasValue OrElse GeneralHelpers.ExactMatch(itemInCache.QuestionID, QuestionID) Then
              item = itemInCache
              Exit For
            End If
          End If
        End If

      Next

      ' is the data in cache?
      If item.MasterData Is Nothing Then

        ' No, go get the master data and add to cache
        item.CacheItemID = Date.Now.Ticks
        item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_WinScreenList)
        item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_WinScreenList)
        item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_WinScreenList)

        Dim dbConn As New Connection
        Dim cmd As SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim table As New DataTable
        Dim tsk_id = Date.Now.Ticks
        item.Parameters = item.SQLParameters

        Try

          ' Shown only when the database is hit, but hidden on every call by the outer Finally.
          RENNONOR.ShowDALHourGlass?.Invoke()

          If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(dbConn.ConnectionError)
          End If

          cmd = New SqlCommand With {
              .Connection = dbConn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = item.QueryTimeout,
              .CommandText = item.ProcName
          }

          ' SQLParameters builds new parameter objects on each read, so these are separate from
          ' those in Parameters; a SqlParameter can belong to only one command.
          cmd.Parameters.AddRange(item.SQLParameters.ToArray)
          adapter.SelectCommand = cmd
          table.BeginLoadData()
          adapter.Fill(table)
          table.EndLoadData()

          ' truncate result set if exceeds MaxRows
          Dim recCount As Int32 = table.Rows.Count
          ' E.g. 1,200 rows with MaxRows 1,000 keeps the first 1,000 and sets IsMaxRows. A Nothing
          ' MaxRows compares as not True, so nothing is cut.
          If recCount > item.MaxRows Then
            item.IsMaxRows = True
            table = table.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
          End If

          ' The item enters the cache only if every step above succeeded; a failure throws before
          ' the Add.
          item.MasterData = table

          ' Create and add new item to cache list
          CacheItemList.Add(item)
          item.Finalise(ex, tsk_id, Nothing, Nothing, Nothing, False)

        Catch sql As SqlException
          item.Finalise(ex, tsk_id, Nothing, Nothing, sql, False)
        Catch err As Exception
          item.Finalise(ex, tsk_id, Nothing, err, Nothing, False)
        Finally
          dbConn?.CloseConn()
          dbConn.Dispose()
          adapter.Dispose()
        End Try

        ' A failed fetch returns the unfiltered, uncached item; Exit Try still runs the Finally.
        If Not item.Success Then
          result = item
          Exit Try
        End If

      End If

      If item.IsMaxRows Then
        ' Also raised on cache hits, because IsMaxRows is kept on the cached entry.
        RENNONOR.HandleDALIsMaxRows?.Invoke(item)
      End If

      ' Callers receive a new table, never the cached one.
      result = item.ApplyLinq(QuestionID)

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

    Return result

  End Function

End Class

End Namespace
