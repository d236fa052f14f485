' Serves tax-payment extension rows for one tax return and keeps fetched tables in an in-memory
' cache owned by each API instance. Get drops expired entries, then reuses an entry whose
' TaxReturnID matches. Only on a miss does it run the stored procedure, trim the result to MaxRows
' and cache the table. Each successful call ends in CacheItem.ApplyLinq, which returns a new item
' holding only the rows that pass the IsIRS and IsUSState flags, so the cached table is left
' unfiltered.
Imports System.Collections.Concurrent
Imports SqlClient = Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxPayment_USExtensionCodeGen

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by all calls on this instance: entries are added only after a successful fill and
    ''' removed only by the expiry sweep in Get.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxPayment_USExtensionCodeGen"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return If(CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1, True, False)
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Both flags default to False, which applies no filter on that column; a Nothing TaxReturnID
    ''' is still sent to the procedure and used for cache matching.
    ''' </summary>
    Public Function [Get](Optional ByVal IsIRS As Boolean = Nothing, Optional ByVal IsUSState As Boolean = Nothing, Optional ByVal TaxReturnID As Integer? = Nothing) As CacheItem

      Dim result As New CacheItem(TaxReturnID)

      result.ProcName = "usp_GetTaxPayment_USExtensionCodeGen"
      result.RootName = "TaxPayment_USExtensionCodeGen"
      result.RootDisplayName = "TaxPayment_USExtensionCodeGen"

      Dim errMessage As String = Nothing


      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' #### 1. Check for Expired Cache Items - all caches expire 
        For n = 1 To CacheItemList.Count
          ' Each of Count passes takes one entry and re-adds it only if its expiry is still ahead,
          ' so expired entries are dropped; with the default queue backing, each entry is visited
          ' once.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next


        ' #### 2. Check whether the requested data is already in the Cache
        ' Latest Cache dataset first because the Master (broadest unfiltered has the latest ExpiryDateTime)
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

          ' Both branches accept the first entry, latest expiry first, whose TaxReturnID passes
          ' ExactMatch, so IsMaxRows does not change which entry wins.
          If item.IsMaxRows Then
            ' only match the Proc @Parameters Exactly in IsMaxRows subsets
            If Not GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then Continue For

            result = item
            Exit For
          End If

          ' only match the Proc @Parameters Exactly in non-MaxRows Subsets
          If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            result = item
            Exit For
          End If
        Next

        ' cache item was not found

        ' #### 3. Rebuild the Cache
        If result.MasterData Is Nothing Then  ' RELOAD CACHE

          ' Ticks gives a time-based ID; two reloads one second apart differ by 10,000,000.
          result.CacheItemID = DateTime.Now.Ticks
          result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPayment_USExtensionCodeGen)
          result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPayment_USExtensionCodeGen)
          result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPayment_USExtensionCodeGen)

          Dim cn As New Connection
          Dim cm As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim sw As Long = DateTime.Now.Ticks

          ' SQLParameters builds a new list on every read, so Parameters and the command's
          ' parameters hold separate SqlParameter objects, and one SqlParameter can belong to only
          ' one collection.
          result.Parameters = result.SQLParameters 'inline assignment to force reevaluation

          Try
            RENNONOR.ShowDALHourGlass?.Invoke
            ' Turning a failed open into an exception routes it to the generic Catch and Finalise.
            If cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(cn.ConnectionError)
            cm = New SqlClient.SqlCommand With {
              .Connection = cn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = result.QueryTimeout,
              .CommandText = result.ProcName
            }
            cm.Parameters.AddRange(result.SQLParameters.ToArray)
            da.SelectCommand = cm
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            ' Example: with MaxRows 500 and 750 rows returned, IsMaxRows is set and the first 500
            ' rows in procedure order are kept.
            If dt.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              dt = dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable
            End If
            result.MasterData = dt
            ' Reached only when Fill succeeded, so any exception above keeps a failed load out of
            ' the cache.
            CacheItemList.Add(result)
            result.Finalise(errMessage, sw, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            result.Finalise(errMessage, sw, Nothing, Nothing, ex, False)
          Catch ex As Exception
            result.Finalise(errMessage, sw, Nothing, ex, Nothing, False)
          Finally
            ' cn is always created above, so close and dispose run on every path, including a
            ' failed open.
            If cn IsNot Nothing Then cn.CloseConn()
            cn.Dispose()
            da.Dispose()
          End Try

          ' A failure returns the unfiltered request item, skipping the max-rows handler and
          ' ApplyLinq.
          If result.Success = False Then Return result

        End If

        ' Also fires on cache hits of a trimmed entry, so each call that serves partial data
        ' reports it.
        If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
        Return result.ApplyLinq(IsIRS:=IsIRS, IsUSState:=IsUSState)

      Finally
        RENNONOR.HideDALHourGlass?.Invoke
      End Try

    End Function

  End Class

  Public Class CacheExpiry
  End Class

  Public Class CacheItem
    Inherits TELRAREL.Common.DAL.Framework.CacheItem

    Public Property TaxReturnID As Integer?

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


    Public Property IsIRS As Boolean
    Public Property IsUSState As Boolean

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim _LinqParameters As List(Of SqlClient.SqlParameter)
        _LinqParameters = New List(Of SqlClient.SqlParameter)({
          ParameterHelper.CreateParameter("IsIRS", SqlDbType.Bit, ParameterDirection.Input, IsIRS),
          ParameterHelper.CreateParameter("IsUSState", SqlDbType.Bit, ParameterDirection.Input, IsUSState)
        })
        _LinqParameters.AddRange(SQLParameters)
        Return _LinqParameters
      End Get
    End Property

    ''' <summary>
    ''' Copies this entry's metadata into a new item, so the cached MasterData is never altered by
    ''' the filter.
    ''' </summary>
    Public Function ApplyLinq(ByVal IsIRS As Boolean, ByVal IsUSState As Boolean) As CacheItem
      Dim newCachedItem As New CacheItem(TaxReturnID)

      newCachedItem.IsIRS = IsIRS
      newCachedItem.IsUSState = IsUSState

      newCachedItem.CacheItemID = Me.CacheItemID
      newCachedItem.CacheExpiryMins = Me.CacheExpiryMins
      newCachedItem.ExpiryDateTime = Me.ExpiryDateTime
      newCachedItem.ProcName = Me.ProcName
      newCachedItem.RootName = Me.RootName
      newCachedItem.RootDisplayName = Me.RootDisplayName
      newCachedItem.IsMaxRows = Me.IsMaxRows

      'APPLY THE LINQ PREDICATES AT THIS POINT ############
      'If you use them they should match the ones declared in LinqParameters

      '"==TaskSpecifics.LinqPredicates"==
      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

        Dim linqRows As IEnumerable(Of DataRow)

        Try
          ' A False flag passes every row, and a True flag keeps only rows whose column is True.
          ' For example, IsIRS True with IsUSState False keeps ISIRS rows whatever their
          ' ISUSSTATE. A DBNull in a checked column makes Field throw, which surfaces as the
          ' wrapped exception.
          linqRows = MasterData.AsEnumerable.Where(Function(row) (newCachedItem.IsIRS = False OrElse (newCachedItem.IsIRS = True AndAlso row.Field(Of Boolean)(Fields.ISIRS))) AndAlso
            (newCachedItem.IsUSState = False OrElse (newCachedItem.IsUSState = True AndAlso row.Field(Of Boolean)(Fields.ISUSSTATE))) AndAlso
            True
          ).Select(Function(row) row)
          linqRows = linqRows.ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for TaxPayment_USExtensionCodeGen", ex)
        End Try

        ' The predicates ran inside the Try; Count and CopyToDataTable read the listed rows.
        If linqRows IsNot Nothing AndAlso linqRows.Count > 0 Then
          'did it apply to more than just the columns ie to the rows...
          newCachedItem.MasterData = linqRows.CopyToDataTable
        Else
          ' CopyToDataTable throws on an empty sequence, so no matching rows yields a Clone: same
          ' columns, zero rows.
          newCachedItem.MasterData = MasterData.Clone
        End If

      Else
        ' Copy duplicates schema and rows, so the caller still gets its own table.
        newCachedItem.MasterData = MasterData.Copy
      End If

      Return newCachedItem
    End Function

  End Class

End Namespace
