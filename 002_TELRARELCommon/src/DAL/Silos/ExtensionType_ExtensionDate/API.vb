Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ExtensionType_ExtensionDate

  ''' <summary>
  ''' Per-instance cache of usp_GetExtensionType_ExtensionDate results, one entry per key pair, held
  ''' in a thread-safe BlockingCollection shared by all callers of this instance.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ExtensionType_ExtensionDate"

    ''' <summary>
    ''' True only when exactly one entry holds the ID; no entry or a duplicate gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
          Optional ByVal ExtensionTypeID As Integer? = Nothing,
          Optional ByVal TaxYear As Integer? = Nothing
          ) As Silos.ExtensionType_ExtensionDate.CacheItem

      ' Declare a new cache item to store the data for this specific entity type
      Dim cacheItemResult As New Silos.ExtensionType_ExtensionDate.CacheItem(ExtensionTypeID, TaxYear)

      ' Assign key values to the cacheitem(s)
      cacheItemResult.ProcName = "usp_GetExtensionType_ExtensionDate"
      cacheItemResult.RootName = "ExtensionType_ExtensionDate"
      cacheItemResult.RootDisplayName = "ExtensionType_ExtensionDate"

      ' Temporary string variables
      Dim userName As String = Nothing

      ' Recorded on every call, including cache hits and failures.
      TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

      ' The outer Finally hides the hour glass on every exit path, including the early error
      ' return and any exception.
      Try

        ' =========================================================
        ' Clear old cache
        ' =========================================================
        For n = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        ' =========================================================


        ' =========================================================
        ' Check to see if data already exists in cache
        ' =========================================================
        Dim filteredCacheItem As CacheItem = Nothing

        ' Get any item where the date time does match what is in the cache item list
        For Each item In (From tempItem In CacheItemList
                          Order By tempItem.ExpiryDateTime Descending)

          ' Entries are scanned latest expiry first, so the newest matching entry wins; both
          ' branches require both keys to match exactly.
          If item.IsMaxRows Then

            If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.ExtensionTypeID, ExtensionTypeID) AndAlso
               TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxYear, TaxYear) Then

              filteredCacheItem = item
              Exit For

            End If

          Else

            If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.ExtensionTypeID, ExtensionTypeID) AndAlso
               TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.TaxYear, TaxYear) Then

              filteredCacheItem = item
              Exit For

            End If

          End If

        Next


        ' If the filtered cache reference is not nothing, assign it to the cache item which we'll return as a result of this function
        If filteredCacheItem IsNot Nothing Then

          ' A hit returns the cached instance itself, so changes the caller makes to it are seen
          ' by later callers.
          cacheItemResult = filteredCacheItem

        End If
        ' =========================================================


        ' If master data cache item is null, add it and assign it to cacheitemResult
        If cacheItemResult.MasterData Is Nothing Then

          ' Set the remaining required values at the start of execution
          cacheItemResult.CacheItemID = DateTime.Now.Ticks
          ' Reached only on a miss; a hit keeps the timeout, expiry and row limit it was stored
          ' with.
          cacheItemResult.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetExtensionType_ExtensionDate)
          cacheItemResult.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetExtensionType_ExtensionDate)
          cacheItemResult.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetExtensionType_ExtensionDate)


          ' ===========================================================================================
          ' VB.net code to call the stored procedure in SQL server and return a datatable from the cache
          ' ===========================================================================================
          Dim connection = New Framework.Connection()
          Dim command As SqlCommand = Nothing
          Dim dataAdapter As New SqlDataAdapter
          Dim dt As New DataTable

          Dim startDateTime = DateTime.Now.Ticks
          Dim RowsReturned As Integer

          ' Get list parameters for this proc call
          cacheItemResult.Parameters = cacheItemResult.SQLParameters

          Try

            ' Show hour glass if necessary
            TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open is thrown here so the general Catch records ConnectionError through
            ' Finalise.
            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(connection.ConnectionError)
            End If

            ' Get the bulk of the cache item and assign it to the static cache item
            command = New SqlCommand With {
                        .Connection = connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItemResult.QueryTimeout,
                        .CommandText = cacheItemResult.ProcName
                      }
            command.Parameters.AddRange(cacheItemResult.SQLParameters.ToArray)

            ' Hook the above command object to the data adapter
            dataAdapter.SelectCommand = command

            ' Fill the data table
            dt.BeginLoadData()
            ' BeginLoadData suspends notifications, index upkeep and constraint checks during
            ' Fill; EndLoadData restores them.
            dataAdapter.Fill(dt)
            dt.EndLoadData()

            ' Perform max row check
            RowsReturned = dt.Rows.Count
            ' Flags only when rows exceed the limit: with MaxRows 500, 501 rows are cut to the
            ' first 500 and flagged, while exactly 500 stay unflagged. A MaxRows of Nothing makes
            ' the test false. A MaxRows of zero with any rows makes CopyToDataTable throw on the
            ' empty sequence, which is recorded as a general error.
            If RowsReturned > cacheItemResult.MaxRows Then
              cacheItemResult.IsMaxRows = True

              ' Only copy across to the new datatable if we've hit the max row count
              dt = dt.AsEnumerable.Take(cacheItemResult.MaxRows.Value).CopyToDataTable
            End If

            ' Assign the returned datatable into the cache item
            cacheItemResult.MasterData = dt

            ' Add the cache item to the cache item list
            CacheItemList.Add(cacheItemResult)

            ' Finalise the cache item object
            cacheItemResult.Finalise(userName, startDateTime, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException
            ' Database error
            cacheItemResult.Finalise(userName, startDateTime, Nothing, Nothing, ex, False)

          Catch ex As Exception
            ' General error occured
            cacheItemResult.Finalise(userName, startDateTime, Nothing, ex, Nothing, False)

          Finally
            ' Runs whether or not the fill succeeded.
            If connection IsNot Nothing Then connection.CloseConn()
            connection.Dispose()
            dataAdapter.Dispose()
          End Try


          ' Return error
          If Not cacheItemResult.Success Then
            ' A failed item never reached CacheItemList.Add, so the next call queries again;
            ' max-rows handling is skipped.
            Return cacheItemResult
          End If
          ' ===========================================================================================

        End If

        ' Throw max rows error if necessary
        If cacheItemResult.IsMaxRows Then TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemResult)

        ' Return cache item data
        Return cacheItemResult

      Finally
        ' Hide Hour glass if necessary
        TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
