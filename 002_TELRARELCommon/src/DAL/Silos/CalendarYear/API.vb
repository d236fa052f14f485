' Serves CalendarYear lookups from an in-memory cache, calling the usp_GetCalendarYear stored
' procedure only when no cached result can cover the request. Get first handles row security and
' looks up the calling user's name when a WebUID is given. It then removes expired entries and
' searches the remaining ones, most distant expiry first. On a miss it loads rows from the
' database, caps them at the configured maximum, and adds the result to the cache. Each successful
' path ends in CacheItem.ApplyLinq, which narrows the shared cached rows to the requested flags
' and returns a separate item. CacheItemList is a BlockingCollection, so several threads can take
' and add entries at the same time.
Option Explicit On
Option Strict On

Imports Microsoft.Data

Namespace DAL.Silos.CalendarYear

  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' The shared cache for this API instance; Get removes expired entries from it and adds new
    ''' database results to it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "CalendarYear"

    ''' <summary>
    ''' True only when exactly one cached item has the given ID; no match or duplicates both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In Me.CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Overview:
    ''' This function is called whenever script decides that a get request to the database is needed.
    ''' The code in this function:
    ''' 1. Checks that the user calling the specific function has access to the record they are requesting 
    '''    or that all users should have access to that function.
    ''' 2. Checks if the request has already been made to the database and is in the cache list collection and 
    '''    returns data from the cachelist if it already exists.
    ''' 3. Returns data from the database and if successful, adds this response to the cachelist.
    ''' </summary>
    ''' <param name="IsTaxFileYear"></param>
    ''' <param name="IsTaxYear"></param>
    ''' <param name="IsCurrentOrPast"></param>
    ''' <param name="HasTaxThreshold"></param>
    ''' <param name="IsPast"></param>
    ''' <param name="IsLeaveYear"></param>
    ''' <param name="IsNextOrCurrentOrPast"></param>
    ''' <param name="TaxReturnID">If passed, returns the match for the tax year</param>
    ''' <param name="IsExchangeRateYear"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function [Get](Optional IsTaxFileYear As Boolean = False,
               Optional IsTaxYear As Boolean = False,
               Optional IsCurrentOrPast As Boolean = False,
               Optional HasTaxThreshold As Boolean = False,
               Optional IsPast As Boolean = False,
               Optional IsLeaveYear As Boolean = False,
               Optional IsNextOrCurrentOrPast As Boolean = False,
               Optional TaxReturnID As Integer? = Nothing,
               Optional IsExchangeRateYear As Boolean = False,
               Optional IsNext2OrCurrentOrPast As Boolean = False,
               Optional WebUID As Integer? = Nothing
               ) As CacheItem

      Dim Comments As String
      ' Collects the request flags into a new item; its MasterData stays Nothing unless a cache
      ' hit replaces it, which is how the miss check below is decided.
      Dim ReturnItem As New CacheItem(IsTaxFileYear,
                                 IsTaxYear,
                                 IsCurrentOrPast,
                                 HasTaxThreshold,
                                 IsPast,
                                 IsLeaveYear,
                                 IsNextOrCurrentOrPast,
                                 TaxReturnID,
                                 IsExchangeRateYear,
                                 IsNext2OrCurrentOrPast)

      With ReturnItem
        .ProcName = "usp_GetCalendarYear"
        .RootName = "CalendarYear"
        .RootDisplayName = "CalendarYear"
      End With

      ' Stamped on every call, before any early return.
      TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' With row security on, a call without WebUID gets a finalised item with no data and makes
        ' no database call.
        If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity = True AndAlso
           Not WebUID.HasValue Then

          ReturnItem.Finalise(Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              Nothing,
                              True)
          Return ReturnItem

        End If

        'Get the user name of the calling user
        If WebUID.HasValue Then

          ' When this user lookup fails, its ExtendedErrorMessage is copied onto the returned item
          ' and the search stops.
          Dim getDBUser As Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If getDBUser.Success = False Then
            ReturnItem.Finalise(Comments,
                                Nothing,
                                getDBUser.ExtendedErrorMessage,
                                Nothing,
                                Nothing,
                                False)
            Return ReturnItem
          End If

          ' The composite user name becomes the Comments passed to every later Finalise call.
          Comments = getDBUser.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

        End If

        ' Purge the cache of all expired records for this table
        For n = 1 To Me.CacheItemList.Count
          ' Each pass removes one item and puts it back only if it has not expired. The loop runs
          ' for the count taken at the start, so every original item is checked once; for example,
          ' three items with one expired leave two.
          Dim taken As CacheItem = Nothing
          If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
        Next

        ' Check the cache for a match
        For Each cacheItem As CacheItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          ' A truncated (max-rows) result is reused only when ExactMatch holds for every argument,
          ' because missing rows could not be restored by filtering.
          If cacheItem.IsMaxRows Then
            If Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.IsTaxFileYear, IsTaxFileYear) OrElse
               Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.IsTaxYear, IsTaxYear) OrElse
               Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.IsCurrentOrPast, IsCurrentOrPast) OrElse
               Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.HasTaxThreshold, HasTaxThreshold) OrElse
               Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.IsPast, IsPast) OrElse
               Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.IsLeaveYear, IsLeaveYear) OrElse
               Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.IsNextOrCurrentOrPast, IsNextOrCurrentOrPast) OrElse
               Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.TaxReturnID, TaxReturnID) OrElse
               Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.IsExchangeRateYear, IsExchangeRateYear) OrElse
               Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.IsNext2OrCurrentOrPast, IsNext2OrCurrentOrPast) Then
              Continue For
            End If
            ReturnItem = cacheItem
            Exit For
          End If

          ' For the boolean flags, a cached item with the flag True is reused only if the request
          ' also sets it. A cached False can serve either value, and ApplyLinq narrows the rows
          ' later. For example, cached IsPast=False can serve a request with IsPast=True, but
          ' cached IsTaxYear=True cannot serve IsTaxYear=False.
          If cacheItem.IsTaxFileYear = True AndAlso Not cacheItem.IsTaxFileYear = IsTaxFileYear Then
            Continue For
          End If
          If cacheItem.IsTaxYear = True AndAlso Not cacheItem.IsTaxYear = IsTaxYear Then
            Continue For
          End If
          If cacheItem.IsCurrentOrPast = True AndAlso Not cacheItem.IsCurrentOrPast = IsCurrentOrPast Then
            Continue For
          End If
          If cacheItem.HasTaxThreshold = True AndAlso Not cacheItem.HasTaxThreshold = HasTaxThreshold Then
            Continue For
          End If
          If cacheItem.IsPast = True AndAlso Not cacheItem.IsPast = IsPast Then
            Continue For
          End If
          If cacheItem.IsLeaveYear = True AndAlso Not cacheItem.IsLeaveYear = IsLeaveYear Then
            Continue For
          End If
          If cacheItem.IsNextOrCurrentOrPast = True AndAlso Not cacheItem.IsNextOrCurrentOrPast = IsNextOrCurrentOrPast Then
            Continue For
          End If
          ' TaxReturnID must pass ExactMatch even on unlimited items, since ApplyLinq does not
          ' filter on it.
          If Not TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(cacheItem.TaxReturnID, TaxReturnID) Then
            Continue For
          End If
          If cacheItem.IsExchangeRateYear = True AndAlso Not cacheItem.IsExchangeRateYear = IsExchangeRateYear Then
            Continue For
          End If
          If cacheItem.IsNext2OrCurrentOrPast = True AndAlso Not cacheItem.IsNext2OrCurrentOrPast = IsNext2OrCurrentOrPast Then
            Continue For
          End If

          ' This workflow only occurs if a match has been found.
          ReturnItem = cacheItem
          ' Because items are visited by descending expiry, the first match is the one that stays
          ' valid longest.
          Exit For

        Next

        ' If no match found in cache, collect from db.
        If ReturnItem.MasterData Is Nothing Then

          ' On a miss, the current tick count becomes this entry's cache ID, and timeout, expiry
          ' minutes and row cap are read per procedure.
          ReturnItem.CacheItemID = DateTime.Now.Ticks

          ReturnItem.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCalendarYear)
          ReturnItem.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCalendarYear)
          ReturnItem.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCalendarYear)

          Dim dbConnection As New Framework.Connection
          Dim dbCommand As SqlClient.SqlCommand
          Dim da As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          ' Ticks taken before the query are passed to every Finalise call on this path.
          Dim ticks = DateTime.Now.Ticks

          ReturnItem.Parameters = ReturnItem.SQLParameters

          Try

            TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open is raised as an exception, so the general catch below finalises the
            ' item with the connection error.
            If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(dbConnection.ConnectionError)
            End If

            dbCommand = New SqlClient.SqlCommand With {
              .Connection = dbConnection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = ReturnItem.QueryTimeout,
              .CommandText = ReturnItem.ProcName
            }

            dbCommand.Parameters.AddRange(ReturnItem.SQLParameters.ToArray)

            da.SelectCommand = dbCommand

            ' Suspending load notifications while Fill runs avoids per-row index and constraint
            ' work.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            ' Only the first MaxRows rows are kept and IsMaxRows is set; for example, 750 rows
            ' with MaxRows 500 keep 500 and mark the item truncated.
            If dt.Rows.Count > ReturnItem.MaxRows Then
              ReturnItem.IsMaxRows = True
              dt = (From r As DataRow In dt Take ReturnItem.MaxRows.Value).CopyToDataTable
            End If

            ReturnItem.MasterData = dt

            ' Only results loaded without an exception are cached, so a failed query is retried on
            ' the next call.
            Me.CacheItemList.Add(ReturnItem)
            ReturnItem.Finalise(Comments, ticks, Nothing, Nothing, Nothing, False)

          Catch ex_sql As SqlClient.SqlException
            ' SQL errors and other errors go to different Finalise arguments, and both leave ticks
            ' and Comments as on success.
            ReturnItem.Finalise(Comments, ticks, Nothing, Nothing, ex_sql, False)
          Catch ex As Exception
            ReturnItem.Finalise(Comments, ticks, Nothing, ex, Nothing, False)
          Finally
            If dbConnection IsNot Nothing Then
              dbConnection.CloseConn()
            End If
            dbConnection.Dispose()
            da.Dispose()
          End Try

          ' A failed load returns the unfiltered, finalised item straight away instead of passing
          ' it through ApplyLinq.
          If Not ReturnItem.Success Then
            Return ReturnItem
          End If

        End If

        ' Runs for fresh loads and for cache hits, so the handler fires every time truncated data
        ' is served.
        If ReturnItem.IsMaxRows Then
          'User has retrieved maximum number of rows allowed - handle this event
          TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(ReturnItem)
        End If

        ' TaxReturnID is not passed here, because the cache search already required an exact
        ' TaxReturnID match. The hourglass is hidden in Finally on every exit, including the early
        ' returns above.
        Return ReturnItem.ApplyLinq(IsTaxFileYear,
                                    IsTaxYear,
                                    IsCurrentOrPast,
                                    HasTaxThreshold,
                                    IsPast,
                                    IsLeaveYear,
                                    IsNextOrCurrentOrPast,
                                    IsExchangeRateYear,
                                    IsNext2OrCurrentOrPast)

      Finally
        'Hide the hour glass
        TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry
  End Class

End Namespace
