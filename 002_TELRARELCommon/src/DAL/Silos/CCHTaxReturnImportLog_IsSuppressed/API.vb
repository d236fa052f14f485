Imports TELRAREL.Common.Helpers.Constants.Enums
Imports TELRAREL.Common.Helpers.Constants
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.ComponentModel

Namespace DAL.Silos.CCHTaxReturnImportLog_IsSuppressed

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "CCHTaxReturnImportLog_IsSuppressed"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID. Duplicates read as False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns the live cached result for TaxYear, otherwise runs the procedure and caches it.
    ''' Check Success on the result. A failed fetch is returned uncached, so the next call retries.
    ''' </summary>
    Public Function [Get](Optional ByVal TaxYear As Integer? = Nothing) As CacheItem

      Dim c As CacheItem = New CacheItem(TaxYear)
      Dim CacheKey As String = Nothing

      c.ProcName = "usp_GetCCHTaxReturnImportLog_IsSuppressed"
      c.RootName = "CCHTaxReturnImportLog_IsSuppressed"
      c.RootDisplayName = "CCHTaxReturnImportLog_IsSuppressed"

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        'Expire all items where the default TTL (expiry) has been reached
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        'From the cache get any matching items.
        'Note that orderby desc holds latest first, and needs to be
        'so in event more than one match exists (which try to avoid)
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
          If item.IsMaxRows Then
            'We were not previously able to build the complete data set 
            'in which case continue the cache search as we still need to refresh the data
            'from source
            If Not GeneralHelpers.ExactMatch(item.TaxYear, TaxYear) Then Continue For
            c = item
            Exit For
          Else
            'We expect only 1 matching set of cache data (unless the 
            'key is built of unique ID's that do not natively live
            'within the data set of this data layer call, but this 
            'would need specific code)
            If GeneralHelpers.ExactMatch(item.TaxYear, TaxYear) Then
              c = item
              Exit For
            End If
          End If
        Next

        'No previously cached data for current call params exists, so 
        'retrieve from source
        If c.MasterData Is Nothing Then

          ' Ticks give each fetch a time-ordered ID for CacheExists. Settings are read per fetch,
          ' so changes apply from the next miss.
          c.CacheItemID = System.DateTime.Now.Ticks
          c.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.ObjectID.ProcObject_CCHTaxReturnImportLog_IsSuppressed)
          c.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Enums.ObjectID.ProcObject_CCHTaxReturnImportLog_IsSuppressed)
          c.MaxRows = RENNONOR.DataLayer.GetMaxRows(Enums.ObjectID.ProcObject_CCHTaxReturnImportLog_IsSuppressed)

          Dim connection As New Connection
          Dim comm As SqlCommand
          Dim cmd As New SqlDataAdapter
          Dim dt As New DataTable
          Dim procExecStart As Long = DateTime.Now.Ticks

          c.Parameters = c.SQLParameters

          Try
            ' Shown only when going to the database. The outer Finally hides it on every exit,
            ' cache hits included.
            RENNONOR.ShowDALHourGlass?.Invoke()

            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(connection.ConnectionError)
            End If

            comm = New SqlCommand With {.Connection = connection.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = c.QueryTimeout,
                                        .CommandText = c.ProcName}

            comm.Parameters.AddRange(c.SQLParameters.ToArray)

            cmd.SelectCommand = comm

            ' BeginLoadData suspends constraint checks and index upkeep during Fill; EndLoadData
            ' restores them.
            dt.BeginLoadData()
            cmd.Fill(dt)
            dt.EndLoadData()

            ' Example: MaxRows 500 with 620 rows returned keeps the first 500 and flags the item.
            ' Exactly 500 rows is not flagged.
            If dt.Rows.Count > c.MaxRows Then
              c.IsMaxRows = True  'Trigger an on cache end expiration if relevant
              dt = dt.AsEnumerable.Take(c.MaxRows).CopyToDataTable
            End If

            c.MasterData = dt
            ' Added only after a successful fill, so a failed call never leaves an empty entry in
            ' the cache.
            CacheItemList.Add(c)

            c.Finalise(CacheKey, procExecStart)

          Catch sqlex As SqlException
            c.Finalise(CacheKey, procExecStart, Nothing, Nothing, sqlex)
          Catch ex As Exception
            c.Finalise(CacheKey, procExecStart, Nothing, ex)
          Finally
            If Not connection Is Nothing Then
              connection.CloseConn()
            End If
            connection.Dispose()
            cmd.Dispose()
          End Try

          ' On failure the item is returned without running the max-rows handler.
          If Not c.Success Then
            Return c
          End If

        End If

        If c.IsMaxRows Then
          'The source data set was greater or equal to the maximum possible
          'hence build a complete set at next data source retresh
          RENNONOR.HandleDALIsMaxRows?.Invoke(c)
        End If

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

      Return c

    End Function

  End Class

End Namespace
