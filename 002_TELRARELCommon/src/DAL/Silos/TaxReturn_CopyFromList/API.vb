' Returns rows from usp_GetTaxReturn_CopyFromList for a client, served from an in-memory cache
' when possible. Get resolves the caller's username and drops expired cache items. It then reuses
' the matching item with the latest expiry. On a miss, it runs the procedure, trims the result to
' the configured maximum row count and adds a new item to the cache. A successful call returns a
' copy built by ApplyLinq and filtered for the WebUID, not the cached item itself.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_CopyFromList
  Public Class API

#Region "Private"
    Private _CacheItemList As BlockingCollection(Of CacheItem)
    Private _CacheName As String
    ''' <summary>
    ''' Supplied once in the constructor, and used to open a connection only on a cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
      Get
        Return _CacheItemList
      End Get
      Set(value As BlockingCollection(Of CacheItem))
        _CacheItemList = value
      End Set
    End Property
    Friend Property CacheName As String
      Get
        Return _CacheName
      End Get
      Set(value As String)
        _CacheName = value
      End Set
    End Property
#End Region

#Region "Public"
    ''' <summary>
    ''' Counts items carrying the given ID, so the result is False both when none has it and when
    ''' more than one does.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property
#End Region

#Region "New"
    Public Sub New(appDbCredentials As AppDBCredentials)
      CacheItemList = New BlockingCollection(Of CacheItem)
      CacheName = "TaxReturn_CopyFromList"
      _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Get"
    Public Function [Get](Optional ClientID As Nullable(Of Integer) = Nothing, Optional WebUID As Nullable(Of Integer) = Nothing) As CacheItem
      Dim currentUsername As String = Nothing
      ' Starts as an empty item keyed by ClientID and is replaced if a cached match is found. If
      ' its MasterData is still Nothing afterwards, that marks a cache miss.
      Dim returnCacheItem As New CacheItem(ClientID)
      returnCacheItem.ProcName = "usp_GetTaxReturn_CopyFromList"
      returnCacheItem.RootName = "TaxReturn_CopyFromList"
      returnCacheItem.RootDisplayName = "TaxReturn_CopyFromList"

      RENNONOR.LastActivityDateTime = Date.Now
      Try
        'validation
        If RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
          ' With row security on, a request without a WebUID is finalised and returned before the
          ' cache is read.
          returnCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return returnCacheItem
        Else
          If WebUID IsNot Nothing Then
            'get current username
            Dim dbUserResult = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
            If dbUserResult.Success = False Then
              returnCacheItem.Finalise(currentUsername, Nothing, dbUserResult.ExtendedErrorMessage, Nothing, Nothing, False)
              Return returnCacheItem
            Else
              currentUsername = dbUserResult.Data.Rows(0).Field(Of String)(DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If
          End If

        End If

        'remove expired data
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          ' Each of the original Count items is taken once and put back only if it has not
          ' expired. For example, three items with one expired leave two after three passes.
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        'take the first available match (if multiple matches, take the most recent)
        For Each item As CacheItem In (From cachedItem In CacheItemList
                                       Order By cachedItem.ExpiryDateTime Descending)
          ' Both branches accept only an exact ClientID match, so a truncated result is reused
          ' only for the same ClientID, just as a full one is.
          If item.IsMaxRows Then
            'If the max rows applied, only match if the request parameters are an 'exact match'
            If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
              returnCacheItem = item
              Exit For
            Else
              Continue For
            End If
          Else
            If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
              returnCacheItem = item
              Exit For
            End If
          End If
        Next

        'No cache found, call proc
        If returnCacheItem.MasterData Is Nothing Then
          ' The tick count at load time serves as the new item's ID, which CacheExists looks up.
          returnCacheItem.CacheItemID = Date.Now.Ticks
          returnCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBWebCacheProcsEL.TaxReturn_CopyFromList)
          returnCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(DAL.Constants.Enums.DBWebCacheProcsEL.TaxReturn_CopyFromList)
          returnCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(DAL.Constants.Enums.DBWebCacheProcsEL.TaxReturn_CopyFromList)
          Dim conn As New DAL.Framework.Connection
          Dim sqlCmd As SqlCommand
          Dim sqlAdapt As New SqlDataAdapter
          Dim sqlResult As New DataTable
          Dim startTime As Long = Date.Now.Ticks

          'populate params
          returnCacheItem.Parameters = returnCacheItem.SQLParameters

          'exec proc
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
              Throw New Exception(conn.ConnectionError)
            End If

            sqlCmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = returnCacheItem.QueryTimeout,
              .CommandText = returnCacheItem.ProcName
            }
            ' SQLParameters builds new objects on each read, so the list stored on the item and
            ' the set added here are separate. This matters because an SqlParameter can belong to
            ' only one collection.
            sqlCmd.Parameters.AddRange(returnCacheItem.SQLParameters.ToArray)

            sqlAdapt.SelectCommand = sqlCmd
            ' BeginLoadData suspends notifications, index maintenance and constraints while Fill
            ' loads the rows.
            sqlResult.BeginLoadData()
            sqlAdapt.Fill(sqlResult)
            sqlResult.EndLoadData()

            'remove rows over maxRows
            Dim numRows As Integer = sqlResult.Rows.Count
            ' Example: with MaxRows at 500 and 620 rows returned, IsMaxRows is set and only the
            ' first 500 rows are kept.
            If numRows > returnCacheItem.MaxRows Then
              returnCacheItem.IsMaxRows = True
              sqlResult = sqlResult.AsEnumerable.Take(returnCacheItem.MaxRows).CopyToDataTable
            End If

            'add to cache
            returnCacheItem.MasterData = sqlResult
            ' If opening or filling throws, this line is skipped, so a failed load is never added
            ' to the cache.
            CacheItemList.Add(returnCacheItem)

            returnCacheItem.Finalise(currentUsername, startTime)

          Catch ex As SqlException
            returnCacheItem.Finalise(currentUsername, startTime, Nothing, Nothing, ex)
          Catch ex As Exception
            returnCacheItem.Finalise(currentUsername, startTime, Nothing, ex)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            sqlAdapt.Dispose()
          End Try

          ' A failed load returns the unfiltered item with its error instead of passing through
          ' ApplyLinq.
          If returnCacheItem.Success = False Then
            Return returnCacheItem
          End If

        End If

        'Is max rows hook
        If returnCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(returnCacheItem)

        ' Both cache hits and fresh loads reach the caller as a row-filtered copy.
        Return returnCacheItem.ApplyLinq(WebUID)

      Finally
        ' Hides the hourglass on every exit, including the early validation return that happens
        ' before it was shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function
#End Region

  End Class
End Namespace
