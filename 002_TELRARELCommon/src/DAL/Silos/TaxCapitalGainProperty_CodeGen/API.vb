Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxCapitalGainProperty_CodeGen
  ''' <summary>
  ''' Loads TaxCapitalGainProperty_CodeGen rows per tax return and caches them. Each API instance
  ''' keeps its own cache list.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxCapitalGainProperty_CodeGen"

    ''' <summary>
    ''' True only when exactly one cached item has the id. None or several give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean

      Get
        Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Returns a cache item containing the requested data from the cache
    ''' or from database into the cache if necessary
    ''' </summary>
    Public Function [Get](
                         Optional TaxReturnID As System.Int32? = Nothing
                         ) As CacheItem

      Dim d As CacheItem

      ' Instantiate the CacheItem to be returned
      d = New CacheItem(TaxReturnID)
      With d
        .ProcName = "usp_GetTaxCapitalGainProperty_CodeGen"
        .RootName = "TaxCapitalGainProperty_CodeGen"
        .RootDisplayName = "TaxCapitalGainProperty_CodeGen"

      End With

      Dim FriendlyError As String = Nothing

      ' Delete expired cache items
      RENNONOR.LastActivityDateTime = Date.Now
      Try
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Return any existing data using new LINQ parameter method"

        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

          ' Return the item's data if a cached version with returnable data exists
          If item.IsMaxRows Then
            ' For maxrows, only match the parameters (exclude those marked as linq parameters)
            If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
              ' Items are scanned latest expiry first, so the newest load for a TaxReturnID wins.
              ' Max-rows and full items are matched on TaxReturnID alike.
              d = item
              Exit For
            End If
          ElseIf GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            ' Linq parameters ignored as if in a maxrows cache set  
            d = item
            Exit For
          End If
        Next

        ' Items enter the cache only after MasterData is set, so Nothing here means no cached item
        ' matched.
        If d.MasterData Is Nothing Then
          ' Database query required

          ' Set the item's expiry mins value
          d.CacheItemID = DateTime.Now.Ticks
          ' All three settings share one key. The CacheItemID is the load time in ticks of 100 ns,
          ' so later loads get larger IDs.
          d.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxCapitalGainProperty_CodeGen)
          d.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxCapitalGainProperty_CodeGen)
          d.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxCapitalGainProperty_CodeGen)


          ' Instantiate connection
          Dim Conn As New Framework.Connection

          ' Instantiate command
          Dim cmd As SqlCommand

          ' Instantiate new data adapter
          Dim da As New SqlDataAdapter

          ' Instantiate new data return
          Dim dt As New DataTable

          ' Taken before the connection opens, so the elapsed time passed to Finalise includes
          ' connecting.
          Dim QueryStartTicks As Long = DateTime.Now.Ticks

          ' SQLParameters builds new SqlParameter objects on every read. A parameter may belong to
          ' only one collection, so the list stored here and the one added to the command stay
          ' separate.
          d.Parameters = d.SQLParameters

          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Attempt to open connection
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            ' Configure the command object
            cmd = New SqlCommand
            With cmd
              .Connection = conn.Conn
              .CommandType = CommandType.StoredProcedure
              ' CommandTimeout is in seconds, and 0 lets the command wait indefinitely.
              .CommandTimeout = d.QueryTimeout
              .CommandText = d.ProcName
            End With

            ' Add the parameters for the command from the SqlParameters property
            cmd.Parameters.AddRange(d.SQLParameters.ToArray())

            ' Create the data adapter to run the command
            da.SelectCommand = cmd

            ' Run the command by invoking the data adapter, passing in the data table to receive the data
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            ' The whole result is read before truncation. Example: with MaxRows 500 and 650 rows,
            ' the first 500 are kept and IsMaxRows is set. With MaxRows 0 and any rows, the empty
            ' Take makes CopyToDataTable throw, and the general Catch records it.
            If dt.Rows.Count > d.MaxRows Then
              d.IsMaxRows = True
              dt = dt.AsEnumerable.Take(d.MaxRows).CopyToDataTable
            End If

            ' Assign the data result to this new cache item
            d.MasterData = dt

            ' Add this item to the list
            CacheItemList.Add(d)

            ' The item is added to the cache only after a successful fill and before Finalise, so
            ' a failed load is never cached.
            d.Finalise(FriendlyError, QueryStartTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlException
            ' SQL errors go in their own Finalise argument, apart from other exceptions such as a
            ' failed connection open.
            d.Finalise(FriendlyError, QueryStartTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception

            ' Capture exception and set against cache item
            d.Finalise(FriendlyError, QueryStartTicks, Nothing, ex, Nothing, False)

          Finally

            ' Close the connection if open
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If

            conn.Dispose()
            da.Dispose()

          End Try

          ' Get out immediately if any DB error
          If Not d.Success Then Return d

        End If

        ' Otherwise return from cache...

        ' Show glimmer for maxrows
        If d.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(d)

        Return d
      Finally
        ' Runs on every exit, including cache hits where the hourglass was never shown.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class


End Namespace
