Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.FBARAccountType

  ''' <summary>
  ''' Per-instance cache of usp_GetFBARAccountType results, held in a thread-safe BlockingCollection
  ''' shared by all callers of this instance.
  ''' </summary>
  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "FBARAccountType"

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
          Optional ByVal FBARAccountTypeID As Integer? = Nothing,
          Optional ByVal AccountOwnershipTypeID As Integer? = Nothing,
          Optional ByVal WebUID As Integer? = Nothing
          ) As Silos.FBARAccountType.CacheItem

      ' Declare a new cache item to store the data for this specific entity type
      Dim cacheItemResult As New Silos.FBARAccountType.CacheItem(FBARAccountTypeID, AccountOwnershipTypeID)

      ' Assign key values to the cacheitem(s)
      cacheItemResult.ProcName = "usp_GetFBARAccountType"
      cacheItemResult.RootName = "FBARAccountType"
      cacheItemResult.RootDisplayName = "FBARAccountType"

      ' Temporary string variables
      Dim userName As String = Nothing

      ' Recorded on every call, including security rejections and cache hits.
      TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

      ' The outer Finally hides the hour glass on every exit path, including the security and
      ' error returns.
      Try

        ' Security checks (required for 1:1 child data only / top level parent entities can be left blank
        If TELRAREL.Common.Helpers.RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
          cacheItemResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return cacheItemResult
        End If

        ' Get security data and filter so only VIEW PERMISSION is allowed for the user
        If WebUID.HasValue Then

          ' ===============================================================================
          '  Validate the caller can view parent data
          ' ===============================================================================

          Dim securityCacheItem As Framework.CacheItem = TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
          ' A failed security lookup passes its error message on and stops before the cache is
          ' read.
          If Not securityCacheItem.Success Then
            cacheItemResult.Finalise(userName, Nothing, securityCacheItem.ExtendedErrorMessage, Nothing, Nothing, False)
            Return cacheItemResult
          End If

          ' Get the caller's composite user name to pass in to the oldest data alteration date as this result is based on the combination of both user + person data
          userName = securityCacheItem.Data.Rows(0).Field(Of String)(TELRAREL.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
          ' ===============================================================================

        End If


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

          ' A truncated entry may lack the requested rows, so it serves only a request with the
          ' same two keys.
          If item.IsMaxRows Then

            If TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.FBARAccountTypeID, FBARAccountTypeID) AndAlso
               TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.AccountOwnershipTypeID, AccountOwnershipTypeID) Then

              filteredCacheItem = item
              Exit For

            End If

          Else

            ' A complete entry stored without FBARAccountTypeID holds every account type for its
            ' ownership type, and ApplyLinq filters it later. For example, an entry for (Nothing,
            ' 2) serves a request for (5, 2).
            If (Not item.FBARAccountTypeID.HasValue OrElse TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.FBARAccountTypeID, FBARAccountTypeID)) AndAlso
              TELRAREL.Common.Helpers.GeneralHelpers.ExactMatch(item.AccountOwnershipTypeID, AccountOwnershipTypeID) Then

              filteredCacheItem = item
              Exit For

            End If

          End If

        Next


        ' If the filtered cache reference is not nothing, assign it to the cache item which we'll return as a result of this function
        If filteredCacheItem IsNot Nothing Then

          ' The cached instance is kept as is; ApplyLinq below hands the caller a copy.
          cacheItemResult = filteredCacheItem

        End If
        ' =========================================================


        ' If master data cache item is null, add it and assign it to cacheitemResult
        If cacheItemResult.MasterData Is Nothing Then

          ' Set the remaining required values at the start of execution
          cacheItemResult.CacheItemID = DateTime.Now.Ticks
          ' Reached only on a miss; a hit keeps the timeout, expiry and row limit it was stored
          ' with.
          cacheItemResult.QueryTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetFBARAccountType)
          cacheItemResult.CacheExpiryMins = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetFBARAccountType)
          cacheItemResult.MaxRows = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetFBARAccountType)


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
            dataAdapter.Fill(dt)
            dt.EndLoadData()

            ' Perform max row check
            RowsReturned = dt.Rows.Count
            ' Flags only when rows exceed the limit: with MaxRows 500, 501 rows are cut to the
            ' first 500 and flagged, while exactly 500 stay unflagged. A MaxRows of Nothing makes
            ' the test false.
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
            If connection IsNot Nothing Then connection.CloseConn()
            connection.Dispose()
            dataAdapter.Dispose()
          End Try


          ' Return error / do not attempt to apply linq
          If Not cacheItemResult.Success Then
            ' Returns without ApplyLinq; the failed item was never cached, so the next call
            ' queries again.
            Return cacheItemResult
          End If
          ' ===========================================================================================

        End If

        ' Throw max rows error if necessary
        If cacheItemResult.IsMaxRows Then TELRAREL.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemResult)

        ' Apply post data reader filtering and parameter assignment to cache item
        Return cacheItemResult.ApplyLinq(
          FBARAccountTypeID
          )

      Finally
        ' Hide Hour glass if necessary
        TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
