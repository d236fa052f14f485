' Fetches rows from the usp_GetTaxPayment_USStatePriorYearBalanceCodeGen stored procedure for an
' optional tax return ID and keeps each result in an in-memory cache owned by the API instance.
' Each Get call first drops expired CacheItem entries, then reuses the newest-expiring entry whose
' TaxReturnID matches. Only on a miss does it open a connection, fill a DataTable, cap it at the
' configured row limit and add it to the cache. CacheItem carries the query's ID and builds a
' fresh SqlParameter list on every read, so the command and the item's stored Parameters never
' share parameter objects. Hourglass and truncation callbacks are invoked around the work when
' they are assigned.
Namespace DAL.Silos.TaxPayment_USStatePriorYearBalanceCodeGen

  Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ''' <summary>
    ''' Belongs to each API instance, so only callers using the same instance share cached results;
    ''' BlockingCollection defaults to a FIFO queue, which the expiry sweep in Get relies on.
    ''' </summary>
    Friend Property CacheItemList() As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName() As String = "TaxPayment_USStatePriorYearBalanceCodeGen"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; IDs are the tick count taken when the
    ''' query ran.
    ''' </summary>
    ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Dim match = From item In CacheItemList Where item.CacheItemID = id
        Return match.Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem

      Dim CompiledItem As New CacheItem(TaxReturnID)

      CompiledItem.ProcName = "usp_GetTaxPayment_USStatePriorYearBalanceCodeGen"
      CompiledItem.RootName = "TaxPayment_USStatePriorYearBalanceCodeGen"
      CompiledItem.RootDisplayName = "TaxPayment_USStatePriorYearBalanceCodeGen"

      Dim SuccessMessage As String = Nothing

      Global.TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try ' ensure final execution of HideDALHourGlass

        ' Clean the expired items from the list
        For n = 1 To CacheItemList.Count
          ' Takes Count items once from the front and re-adds only the unexpired ones, so each
          ' item is visited once; with three items and one expired, two go back.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' get it from cache if available
        For Each item In From x In CacheItemList Order By x.ExpiryDateTime Descending
          ' Items are scanned newest expiry first, and truncated or not, the first item that
          ' ExactMatch pairs with the requested TaxReturnID is reused.
          If item.IsMaxRows Then
            If Global.TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              CompiledItem = item
              Exit For
            Else
              Continue For
            End If
          End If
          If Global.TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            CompiledItem = item
            Exit For
          End If
        Next

        ' MasterData is still Nothing only when no cached item matched, so only a miss runs the
        ' query.
        If CompiledItem.MasterData Is Nothing Then

          ' initialise
          CompiledItem.CacheItemID = Date.Now.Ticks
          ' Timeout, expiry minutes and row cap are looked up per procedure from the data-layer
          ' settings.
          CompiledItem.QueryTimeout = Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxPayment_USStatePriorYearBalanceCodeGen)
          CompiledItem.CacheExpiryMins = Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxPayment_USStatePriorYearBalanceCodeGen)
          CompiledItem.MaxRows = Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxPayment_USStatePriorYearBalanceCodeGen)

          Dim conn As New DAL.Framework.Connection
          Dim cmd As Microsoft.Data.SqlClient.SqlCommand
          Dim da As New Microsoft.Data.SqlClient.SqlDataAdapter
          Dim dt As New DataTable

          Dim msStart As Long = Date.Now.Ticks

          ' SQLParameters builds a new list on every read, so the command below gets its own
          ' SqlParameter objects; one parameter cannot belong to two collections.
          CompiledItem.Parameters = CompiledItem.SQLParameters

          Try

            Global.TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open becomes a plain Exception, which the general handler below passes to
            ' Finalise.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            cmd = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CompiledItem.QueryTimeout, .CommandText = CompiledItem.ProcName}
            cmd.Parameters.AddRange(CompiledItem.SQLParameters.ToArray)
            da.SelectCommand = cmd

            ' Load mode suspends notifications and index upkeep while Fill adds rows.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            Dim RowCount As Integer = dt.Rows.Count
            ' With MaxRows 500 and 650 rows returned, only the first 500 are kept and IsMaxRows is
            ' set; if MaxRows is Nothing the comparison yields Nothing and no rows are cut.
            If RowCount > CompiledItem.MaxRows Then
              CompiledItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(CompiledItem.MaxRows.Value).CopyToDataTable
            End If
            CompiledItem.MasterData = dt

            ' Only a filled table is cached; any exception skips this line.
            CacheItemList.Add(CompiledItem)

            CompiledItem.Finalise(SuccessMessage, msStart, Nothing, Nothing, Nothing, False)

          Catch ex As Microsoft.Data.SqlClient.SqlException
            ' SQL errors go into a separate Finalise argument from other exceptions.
            CompiledItem.Finalise(SuccessMessage, msStart, Nothing, Nothing, ex, False)
          Catch ex As Exception
            CompiledItem.Finalise(SuccessMessage, msStart, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If

            conn.Dispose()
            da.Dispose()

          End Try
          ' On failure the max-rows handler is skipped.
          If Not CompiledItem.Success Then Return CompiledItem
        End If
        ' Cache hits also reach this line, so a truncated cached item triggers the handler each
        ' time it is served.
        If CompiledItem.IsMaxRows Then Global.TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(CompiledItem)
        Return CompiledItem
      Finally

        ' Runs on every call, cache hits included, although the hourglass is only shown before a
        ' query.
        Global.TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

  End Class

  Public Class CacheExpiry
  End Class

  Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Property TaxReturnID As Integer?

    ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
          DAL.Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID)
        }
      End Get
    End Property

    ''' <summary>
    ''' A new list holding the same entries SQLParameters produces.
    ''' </summary>
    ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim Params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        Params.AddRange(SQLParameters)
        Return Params
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(TaxReturnID As Integer?)
      Me.TaxReturnID = TaxReturnID
    End Sub
  End Class

End Namespace
