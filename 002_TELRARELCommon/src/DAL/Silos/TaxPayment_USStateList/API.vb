' Serves the US-state tax payment list for one tax return through the same cache cycle. Expired
' entries are swept, an entry with a matching TaxReturnID is reused, and only a miss runs the
' stored procedure, trims to MaxRows and caches the table. Get applies no row filter and hands
' back the cached entry itself on a hit, so callers share that object and its MasterData.
Imports System.Collections.Concurrent
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxPayment_USStateList

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Per-instance cache: entries join only after a successful fill and leave only through the
    ''' expiry sweep.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxPayment_USStateList"

    ''' <summary>
    ''' True only when exactly one cached entry carries this ID.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return If(CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1, True, False)
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' A Nothing TaxReturnID is still sent to the procedure and used when matching cached entries.
    ''' </summary>
    Public Function [Get](Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem

      Dim cachedItem As New CacheItem(TaxReturnID)

      cachedItem.ProcName = "usp_GetTaxPayment_USStateList"
      cachedItem.RootName = "TaxPayment_USStateList"
      cachedItem.RootDisplayName = "TaxPayment_USStateList"

      Dim errMessage As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' #### 1. Check for Expired Cache Items - all caches expire 
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          ' Each of Count passes takes one entry and re-adds it only if its expiry is still ahead,
          ' so expired entries are dropped.
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next


        ' #### 2. Check whether the requested data is already in the Cache
        ' Latest Cache dataset first because the Master (broadest unfiltered has the latest ExpiryDateTime)
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

          ' Either branch takes the first entry, newest expiry first, whose TaxReturnID passes
          ' ExactMatch.
          If item.IsMaxRows Then
            ' only match the Proc @Parameters Exactly in IsMaxRows subsets
            If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For

            ' Reuses the cached object itself, not a copy, so changes a caller makes to it are
            ' seen by later callers.
            cachedItem = item
            Exit For
          End If

          ' only match the Proc @Parameters Exactly in non-MaxRows Subsets
          If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            cachedItem = item
            Exit For
          End If
        Next

        ' cache item was not found

        ' #### 3. Rebuild the Cache
        If cachedItem.MasterData Is Nothing Then  ' RELOAD CACHE

          ' Tick-based ID, so entries loaded at different moments get different IDs.
          cachedItem.CacheItemID = DateTime.Now.Ticks
          cachedItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPayment_USStateList)
          cachedItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPayment_USStateList)
          cachedItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPayment_USStateList)

          Dim cn As New Connection
          Dim cm As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim sw As Long = DateTime.Now.Ticks

          ' SQLParameters returns a fresh list each read, so Parameters and the command's
          ' parameters are separate objects.
          cachedItem.Parameters = cachedItem.SQLParameters 'inline assignment to force reevaluation

          Try
            RENNONOR.ShowDALHourGlass?.Invoke
            ' A failed open becomes an exception so that the generic Catch reports it through
            ' Finalise.
            If cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(cn.ConnectionError)
            cm = New SqlClient.SqlCommand With {
              .Connection = cn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cachedItem.QueryTimeout,
              .CommandText = cachedItem.ProcName
            }
            cm.Parameters.AddRange(cachedItem.SQLParameters.ToArray)
            da.SelectCommand = cm
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            ' Example: 1,200 rows against MaxRows 1,000 sets IsMaxRows and keeps the first 1,000
            ' rows.
            If dt.Rows.Count > cachedItem.MaxRows Then
              cachedItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cachedItem.MaxRows).CopyToDataTable
            End If
            cachedItem.MasterData = dt
            ' Reached only when Fill succeeded, so failed loads stay out of the cache.
            CacheItemList.Add(cachedItem)
            cachedItem.Finalise(errMessage, sw, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            cachedItem.Finalise(errMessage, sw, Nothing, Nothing, ex, False)
          Catch ex As Exception
            cachedItem.Finalise(errMessage, sw, Nothing, ex, Nothing, False)
          Finally
            ' cn is never Nothing here, so the connection is closed and disposed on every path.
            If cn IsNot Nothing Then cn.CloseConn()
            cn.Dispose()
            da.Dispose()
          End Try

          ' A failure returns at once, without calling the max-rows handler.
          If cachedItem.Success = False Then
            Return cachedItem
          End If

        End If

        ' Also fires on cache hits of a trimmed entry, not only right after a reload.
        If cachedItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cachedItem)
        Return cachedItem

      '----------------------- Do not add method level Filtering as its a 'Leaf Silo'

      Finally
        ' Runs on every exit, including cache hits that never showed the hourglass.
        RENNONOR.HideDALHourGlass?.Invoke
      End Try

    End Function

  End Class

  Public Class CacheExpiry
  End Class

  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?

    ''' <summary>
    ''' Rebuilt from the current TaxReturnID on every read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim _SQLParameters As New List(Of SqlClient.SqlParameter)
        _SQLParameters.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
        Return _SQLParameters
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub

    ''' <summary>
    ''' Holds only the procedure parameter, matching the absence of any row filter in this silo.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim _LinqParameters As List(Of SqlClient.SqlParameter)
        _LinqParameters = New List(Of SqlClient.SqlParameter)
        _LinqParameters.AddRange(SQLParameters)
        Return _LinqParameters
      End Get
    End Property


  End Class

End Namespace
