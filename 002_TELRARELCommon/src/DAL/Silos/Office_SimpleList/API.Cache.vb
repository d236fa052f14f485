Imports TELRAREL.Common.Contracts
Imports TELRAREL.Common.Models
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports System.Collections.Concurrent

Namespace DAL.Silos.Office_SimpleList

  ''' <summary>
  ''' Serves the office list for a service line from CacheItemList until an entry expires, then
  ''' refetches.
  ''' </summary>
  Public Class [API]
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property [CacheItemList] As New BlockingCollection(Of [CacheItem])
    Friend Property [CacheName] As String = "Office_SimpleList"
    ''' <summary>
    ''' True only when exactly one entry has this ID. IDs are DateTime.Now.Ticks, so two entries
    ''' created in the same tick make this False.
    ''' </summary>
    Default Public ReadOnly Property [CacheExists](id As Long) As Boolean
      Get
        Return CacheItemList.
          Where(Function(item)
                  Return item.CacheItemID = id
                End Function).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Get the Office_SimpleList cache - If the cached data has elapsed its CacheExpiry, then the resultant filtered series will be refreshed automatically.
    ''' </summary>
    Public Function [Get](Optional ServiceLineID As Integer? = Nothing) As CacheItem

      Dim thisItem As New CacheItem(ServiceLineID)

      thisItem.ProcName = "usp_GetOffice_SimpleList"
      thisItem.RootName = "Office_SimpleList"
      thisItem.RootDisplayName = "Office_SimpleList"

      Dim ErrorString As String = Nothing
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' Clear out stale cache data
        For n = 1 To CacheItemList.Count
          ' Expired entries are removed first, so the search below only sees entries still in
          ' date.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        'Get Latest non-expired Cache Item
        For Each candidateItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' A truncated entry holds only part of one ServiceLineID's result, so it only serves a
          ' request that ExactMatch pairs with it.
          If candidateItem.IsMaxRows Then
            ' We're looking for a maxrows query that matches the ServiceLineID filter - Otherwise keep looking.
            If GeneralHelpers.ExactMatch(candidateItem.ServiceLineID, ServiceLineID) Then
              thisItem = candidateItem
              Exit For
            Else
              Continue For ' We need an exact match on the ServiceLineID Flag - Therefore we can keep looking for correct cache item
            End If
          Else
            ' We can now check from coalesced values for the cache-item.
            Dim cacheItemServiceLineID = candidateItem.ServiceLineID
            ' A full entry fetched with no ServiceLineID is reused for any request. One fetched
            ' for a specific ID only serves a matching request.
            If (cacheItemServiceLineID Is Nothing) OrElse
              GeneralHelpers.ExactMatch(candidateItem.ServiceLineID, ServiceLineID) Then
              thisItem = candidateItem
              Exit For
            End If
          End If
        Next

        ' Has the master data been set? If not, get the data.
        If thisItem.MasterData Is Nothing Then
          ' First, we're going to assign the global caching parameters as shown on the Cache tab of the SiloConfig Project.
          ' We grab these in advance of any Try/Catch, because we need to ensure that we DO NOT default the values if the retrievals fail. - If those tasks fail, we need to see the relevant error.
          thisItem.CacheItemID = DateTime.Now.Ticks ' Use the CacheItemID to track this specific item for Stale Cache Testing
          ' These calls sit outside the inner Try, so a failure propagates out of Get instead of
          ' being recorded by Finalise.
          thisItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetOffice_SimpleList)
          thisItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetOffice_SimpleList)
          thisItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetOffice_SimpleList)

          Dim thisCxn As New Connection
          Dim thisSqlCommand As SqlCommand
          Dim thisSqlDataAdapter As New SqlDataAdapter
          Dim thisDataTable As New DataTable
          Dim localStartTicks As Long = DateTime.Now.Ticks

          thisItem.Parameters = thisItem.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            If Not thisCxn.OpenConn([_appDbCredentials].[Server],
                                    [_appDbCredentials].[Database],
                                     _appDbCredentials.UserName,
                                     _appDbCredentials.Password) Then Throw New Exception(thisCxn.ConnectionError)

            ' Global Queries
            thisSqlCommand = New SqlCommand With
                            {.Connection = thisCxn.Conn,
                             .CommandType = CommandType.StoredProcedure,
                             .CommandTimeout = thisItem.QueryTimeout,
                             .CommandText = thisItem.ProcName
                            }
            thisSqlCommand.Parameters.AddRange(thisItem.SQLParameters.ToArray)
            thisSqlDataAdapter.SelectCommand = thisSqlCommand

            thisDataTable.BeginLoadData()

            thisSqlDataAdapter.Fill(thisDataTable)

            thisDataTable.EndLoadData()

            Dim count = thisDataTable.Rows.Count
            ' With MaxRows 500 and 1,200 rows fetched, the first 500 are kept and IsMaxRows is
            ' set. At exactly 500 rows nothing is cut.
            If count > thisItem.MaxRows Then
              thisItem.IsMaxRows = True
              thisDataTable = thisDataTable.AsEnumerable.Take(thisItem.MaxRows).CopyToDataTable ' Perform the MaxRows transformation
            End If

            thisItem.MasterData = thisDataTable
            ' Only a completed fill is cached, so after a failure the next call fetches again.
            CacheItemList.Add(thisItem)

            thisItem.Finalise(ErrorString, localStartTicks)

          Catch theException As SqlException
            ' SqlException must be caught before Exception, which would otherwise catch it.
            thisItem.Finalise(ErrorString, localStartTicks, Nothing, Nothing, theException)
          Catch theException As Exception
            thisItem.Finalise(ErrorString, localStartTicks, Nothing, theException)
          Finally
            thisCxn?.CloseConn()
            thisCxn.Dispose()
            thisSqlDataAdapter.Dispose()
          End Try

          ' A failed item is returned without ApplyLinq, so the caller gets the failure state
          ' rather than a result set.
          If Not thisItem.Success Then
            Return thisItem
          End If

        End If

        ' Use the CacheItem's Linq Parameters to Create the result set
        If thisItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(thisItem)
        Return thisItem.ApplyLinq(ServiceLineID)

      Finally
        ' This also runs on the cache-hit path, where ShowDALHourGlass was never called.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry

  End Class

End Namespace
