Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.HelpText_All

  ''' <summary>
  ''' Each instance owns its own cache, so cached data lives only as long as this object.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "HelpText_All"

    ''' <summary>
    ''' True only when exactly one cached item has this ID. Callers can write api(id).
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' HasHelpText defaults to False, which applies no help-text filter.
    ''' </summary>
    Public Function [Get](Optional HelpTextID As Integer? = Nothing, Optional ScreenID As Integer? = Nothing, Optional HasHelpText As Boolean = Nothing, Optional HasText As Boolean? = Nothing) As CacheItem
      ' HelpText.List passes the filter as HasText.
      If HasText.HasValue Then HasHelpText = HasText.Value

      ' MasterData starts as Nothing. A cache hit replaces Item, which is how the database call is
      ' skipped.
      Dim Item As New CacheItem(HelpTextID, ScreenID, HasHelpText) With {
        .ProcName = "usp_GetHelpText_All",
        .RootName = "HelpText_All",
        .RootDisplayName = "HelpText_All"
      }
      Dim ex As String = Nothing

      ' Updated on every call, whether or not the cache is hit.
      Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
      ' The outer Finally hides the hourglass on every path, including cache hits where it was
      ' never shown.
      Try
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        'NOTE:  If exact match not found for the criteria & we didn't take max # rows at any time and a subset of the data is in the cache (because we took the max # rows), then [if a match is found in the cache with max # rows] we will deliver Nothing
        'THEREFORE:  This cache works on the principle that the key for every call is exactly the same
        Dim HelpText_AllItem As CacheItem
        ' Newest expiry first. A truncated (IsMaxRows) entry may lack rows for other criteria, so
        ' it only serves an identical key. A complete entry also serves narrower requests when its
        ' own criteria are Nothing or False.
        For Each HelpText_AllItem In (From cacheEntry In CacheItemList Order By cacheEntry.ExpiryDateTime Descending)
          If HelpText_AllItem.IsMaxRows Then
            If Helpers.GeneralHelpers.ExactMatch(HelpText_AllItem.HelpTextID, HelpTextID) AndAlso
               Helpers.GeneralHelpers.ExactMatch(HelpText_AllItem.ScreenID, ScreenID) AndAlso
               Helpers.GeneralHelpers.ExactMatch(HelpText_AllItem.HasHelpText, New Boolean?(HasHelpText)) Then
              Item = HelpText_AllItem
              Exit For
            End If
          Else
            If (HelpText_AllItem.HelpTextID Is Nothing OrElse Helpers.GeneralHelpers.ExactMatch(HelpText_AllItem.HelpTextID, HelpTextID)) AndAlso
               (HelpText_AllItem.ScreenID Is Nothing OrElse Helpers.GeneralHelpers.ExactMatch(HelpText_AllItem.ScreenID, ScreenID)) AndAlso
               (Not HelpText_AllItem.HasHelpText OrElse HelpText_AllItem.HasHelpText = HasHelpText) Then
              Item = HelpText_AllItem
              Exit For
            End If
          End If
        Next

        'Go to Db if item not found in the cache
        If Item.MasterData Is Nothing Then

          ' This becomes the ID that CacheExists looks up.
          Item.CacheItemID = Date.Now.Ticks
          Item.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetHelpText_All) 'from silo ID
          Item.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetHelpText_All)
          Item.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetHelpText_All)

          Dim ConnSilo As New DAL.Framework.Connection
          Dim Comm As SqlClient.SqlCommand
          Dim Adpt As New SqlClient.SqlDataAdapter
          Dim DT As New DataTable
          ' Taken before the query so Finalise can time the call.
          Dim DBCalledTicks As Long = Date.Now.Ticks
          ' Stored on the item before the query so the parameters are recorded even if the call
          ' fails.
          Item.Parameters = Item.SQLParameters()
          Try
            'Bring up the hourglass
            Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            'Get the data
            If Not (ConnSilo.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then Throw New Exception(ConnSilo.ConnectionError)
            Comm = New SqlClient.SqlCommand With {
              .Connection = ConnSilo.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = Item.QueryTimeout,
              .CommandText = Item.ProcName
            }
            ' A fresh list from the getter, because a SqlParameter cannot belong to two parameter
            ' collections.
            Comm.Parameters.AddRange(Item.SQLParameters().ToArray)
            Adpt.SelectCommand = Comm
            ' Suspends notifications, index upkeep and constraints while the adapter fills.
            DT.BeginLoadData()
            Adpt.Fill(DT)
            DT.EndLoadData()

            'Determine if the rowcount has been exceeded
            If DT.Rows.Count > Item.MaxRows Then
              ' If MaxRows is Nothing the test above is not True and nothing is trimmed. With
              ' MaxRows 500 and 612 rows returned, the first 500 are kept.
              Item.IsMaxRows = True
              'Remove rows if unnecessary (caching optimisation)
              DT = DT.AsEnumerable.Take(Item.MaxRows.Value).CopyToDataTable
            End If
            Item.MasterData = DT
            ' Only successful fetches reach the cache, so failures are retried on the next call.
            CacheItemList.Add(Item)
            Item.Finalise(ex, DBCalledTicks, Nothing, Nothing, Nothing, False)
          Catch SQLExec As SqlClient.SqlException
            ' Errors are recorded on the item rather than rethrown. The failed item is returned
            ' after the Finally.
            Item.Finalise(ex, DBCalledTicks, Nothing, Nothing, SQLExec, False)
            Exit Try
          Catch exGen As Exception
            Item.Finalise(ex, DBCalledTicks, Nothing, exGen, Nothing, False)
            Exit Try
          Finally
            ' The connection is closed even when OpenConn failed.
            If ConnSilo IsNot Nothing Then ConnSilo.CloseConn()
            ConnSilo.Dispose()
            Adpt.Dispose()
          End Try

          'NOTE: EXCEPTIONS IN THE ABOVE SECTION ARE CAUGHT AND STILL RETURNED HERE
          If Item.Success = False Then Return Item

        End If

        ' Fires for truncated data from both cache and database.
        If Item.IsMaxRows Then Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(Item)
        ' Callers get a filtered copy and never the cached table itself.
        Return Item.ApplyLinq(HelpTextID, ScreenID, HasHelpText) 'applies Linq filter and assigns different Root ID from cached item

      Finally

        'Hide the hourglass
        Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

  End Class


End Namespace
