' Serves expense-type rows for a tax property through a per-instance, in-memory cache in front of
' the stored procedure usp_GetExpenseType_ByTaxProperty. Get first drops expired cache entries,
' then reuses a cached CacheItem whose TaxPropertyID matches. Only on a miss does it open a
' connection, fill a DataTable, trim it to the configured row limit and add the result to
' CacheItemList. CacheItem carries the request key and builds the single SQL parameter, and Fields
' names the result columns.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.ExpenseType_ByTaxProperty

  Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Shared by every Get call on this API instance; BlockingCollection is a thread-safe
    ''' collection, so callers can take and add items concurrently.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ExpenseType_ByTaxProperty"

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' True only when exactly one cached item has this ID, so a duplicated ID reads as absent.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function [Get](
Optional ByVal TaxPropertyID As Integer? = Nothing) As CacheItem

      ' Starts as a fresh, empty item; it is replaced by a cached item on a hit, otherwise it
      ' becomes the new cache entry.
      Dim u As New CacheItem(TaxPropertyID)

      'Proc info
      u.ProcName = "usp_GetExpenseType_ByTaxProperty"
      u.RootName = "ExpenseType_ByTaxProperty"
      u.RootDisplayName = "ExpenseType_ByTaxProperty"

      'Get data from source (DB, memory or file)
      Dim exception As String = Nothing

      TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try
        'Expire all data in memory
        For n = 1 To CacheItemList.Count
          ' The loop bound is read once, and the default queue ordering of BlockingCollection
          ' makes each take remove the oldest item while Add puts survivors at the back, so every
          ' item is checked once and expired ones are simply not put back.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next


        'Use memory identical match
        For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
          ' Candidates are tried with the latest expiry first; both branches accept only an
          ' ExactMatch on TaxPropertyID, so a trimmed (IsMaxRows) result is reused only for the
          ' same key.
          If item.IsMaxRows Then
            If Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxPropertyID, TaxPropertyID) Then Continue For
            u = item
            Exit For
          Else
            If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxPropertyID, TaxPropertyID) Then
              u = item
              Exit For
            End If
          End If
        Next


        'Get data from the DB
        If u.MasterData Is Nothing Then
          ' The creation time in ticks becomes the item's ID, which CacheExists looks up.
          u.CacheItemID = DateTime.Now.Ticks
          u.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetExpenseType_ByTaxProperty)
          u.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetExpenseType_ByTaxProperty)
          ' Timeout, expiry and row limit all come from per-procedure settings keyed by the same
          ' enum value.
          u.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetExpenseType_ByTaxProperty)

          Dim conn As New DAL.Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim startTime As Long = DateTime.Now.Ticks

          u.Parameters = u.SQLParameters

          Try
            TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open is turned into an exception so the generic Catch records it through
            ' Finalise instead of letting it escape.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If
            cmd = New SqlClient.SqlCommand
            With cmd
              .Connection = conn.Conn
              .CommandType = CommandType.StoredProcedure
              .CommandTimeout = u.QueryTimeout
              .CommandText = u.ProcName
            End With
            cmd.Parameters.AddRange(u.SQLParameters.ToArray)
            da.SelectCommand = cmd

            'Call the DB
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()
            ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and the item
            ' is flagged; if MaxRows has no value, the nullable comparison is not True and nothing
            ' is trimmed.
            If dt.Rows.Count > u.MaxRows Then
              u.IsMaxRows = True
              dt = dt.AsEnumerable().Take(u.MaxRows.Value).CopyToDataTable()
            End If
            u.MasterData = dt
            ' Reached only after a successful fill, so an exception anywhere above leaves nothing
            ' cached.
            CacheItemList.Add(u)

            u.Finalise(exception, startTime, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            u.Finalise(exception, startTime, Nothing, Nothing, ex, False)
          Catch ex As Exception
            u.Finalise(exception, startTime, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            da.Dispose()
          End Try

          ' A failed load returns at once and was never cached, so the next call goes to the
          ' database again.
          If Not u.Success Then Return u
        End If


        ' Runs for cache hits as well as fresh loads, so the handler sees every truncated result.
        If u.IsMaxRows Then
          TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(u)
        End If
        Return u

      Finally
        ' Runs on every exit path, including cache hits and early returns.
        TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

  Public Class CacheExpiry
  End Class

  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property TaxPropertyID As Integer?

    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)

      Get
        Return New List(Of SqlClient.SqlParameter) From {
         Helpers.ParameterHelper.CreateParameter("TaxPropertyID", SqlDbType.Int, ParameterDirection.Input, TaxPropertyID)}
        ' OUTPUT parameters not required
      End Get
    End Property

    ''' <summary>
    ''' Each call builds a new list holding the parameters from SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
      Get
        Dim p As New List(Of SqlClient.SqlParameter)
        p.AddRange(SQLParameters)
        Return p
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(
    TaxPropertyID As Integer?)
      Me.TaxPropertyID = TaxPropertyID
    End Sub

  End Class

  ''' <summary>
  ''' Column names of the procedure's result set, for reading DataTable fields.
  ''' </summary>
  Public Module Fields
    Public EXPENSETYPEID As String = "EXPENSETYPEID"
    Public EXPENSETYPENAME As String = "EXPENSETYPENAME"
    Public TAXPROPERTYID As String = "TAXPROPERTYID"
    Public ISOTHER As String = "ISOTHER"

  End Module

End Namespace
