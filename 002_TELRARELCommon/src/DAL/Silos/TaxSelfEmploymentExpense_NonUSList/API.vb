Imports Microsoft.Data.SqlClient

Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Linq
Imports System.Data
Imports TELRAREL.Common.Helpers

Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.TaxSelfEmploymentExpense_NonUSList
''' <summary>
''' Cache and loader for the non-US expense list of a tax return, optionally narrowed to one
''' business.
''' </summary>
Public Class API

#Region "API Compliance"
  ' Self standing API - must not be dependent on any other API - ensure no other api is instanced
#End Region

  ' Generic
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxSelfEmploymentExpense_NonUSList"
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' True only when exactly one cached item carries this ID; duplicates give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
    Get
      Return (From item In CacheItemList
          Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
  Public Function [Get](
    Optional TaxReturnID As Int32? = Nothing,
    Optional TaxSelfEmploymentID As Int32? = Nothing) As CacheItem

    ' Compose the generic cache item
    Dim ci As CacheItem = New CacheItem(TaxReturnID, TaxSelfEmploymentID)
    ci.ProcName = "usp_GetTaxSelfEmploymentExpense_NonUSList"
    ci.RootName = "TaxSelfEmploymentExpense_NonUSList"
    ci.RootDisplayName = "TaxSelfEmploymentExpense_NonUSList"
    Dim errorMessage As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      ' Ensure any out of date cache items are removed
      For n = 1 To Me.CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(taken)
      Next
      ' Get the existing valid cache item if any
      For Each item In
        From i In Me.CacheItemList
          Order By i.ExpiryDateTime Descending

        ' A capped item holds only the first MaxRows rows, so it can serve only the exact same
        ' parameters.
        If item.IsMaxRows Then
          ' Look for specific any matching (maxrows) cache entry 
          If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) AndAlso
            GeneralHelpers.ExactMatch(item.TaxSelfEmploymentID, TaxSelfEmploymentID) Then
            ci = item
            Exit For
          End If
        Else
          ' Look for wider ranging tagret cache item
          If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
            ' An item fetched without a TaxSelfEmploymentID holds every business on the return, so
            ' it can serve any TaxSelfEmploymentID. ApplyLinq narrows it afterwards.
            If Not item.TaxSelfEmploymentID.HasValue OrElse
               GeneralHelpers.ExactMatch(item.TaxSelfEmploymentID, TaxSelfEmploymentID) Then
              ci = item
              Exit For
            End If
          End If
        End If
      Next
      ' MasterData is still Nothing only when no cached item matched.
      If ci.MasterData Is Nothing Then


        ci.CacheItemID = Now.Ticks
        ' Configurable database query timeout.
        ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentExpense_NonUSList)


        ' CacheExpiryMins CACHE EXPIRY MIN CLASSIC - BEGIN
        ' Set the specific cache expiry length in minutes for this cache item.
        ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentExpense_NonUSList)
        ' CACHE EXPIRY MIN - END  


        ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxSelfEmploymentExpense_NonUSList)

        Dim cn As New Framework.Connection
        Dim com As SqlCommand
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim dt As DataTable = New DataTable
        ' Start ticks, passed to Finalise for timing.
        Dim TimeSpanHash As Int64 = Now.Ticks
        ci.Parameters = ci.SQLParameters
        Try
          ' Hidden again in the outer Finally, even on the early return below.
          RENNONOR.ShowDALHourGlass?.Invoke()

          ' Raised here so the general Catch below records the connection error on the item.
          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)


          com = New SqlCommand With {
                  .Connection = cn.Conn,
                  .CommandType = CommandType.StoredProcedure,
                  .CommandTimeout = ci.QueryTimeout,
                  .CommandText = ci.ProcName
              }

          com.Parameters.AddRange(ci.SQLParameters.ToArray)
          da.SelectCommand = com
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()
          ' Process any results
          ' Limit number of maximum rows if this feature is enabled
          If dt.Rows.Count > ci.MaxRows Then

            ci.IsMaxRows = True

            ' The isMaxRows flag marks this cache item as a cached dataset subset

            dt = (From row In dt.AsEnumerable
                     Take ci.MaxRows.Value
                ).CopyToDataTable()
          End If
          ci.MasterData = dt
          ' Cache the latest data
          Me.CacheItemList.Add(ci)
          ci.Finalise(errorMessage, TimeSpanHash, Nothing, Nothing, Nothing, False)
        Catch ex As SqlException
          ci.Finalise(errorMessage, TimeSpanHash, Nothing, Nothing, ex, False)
        Catch ex As Exception
          ci.Finalise(errorMessage, TimeSpanHash, Nothing, ex, Nothing, False)
        Finally
          If cn IsNot Nothing Then
            cn.CloseConn()
          End If
          cn.Dispose()
          da.Dispose()
        End Try
        ' A failed item is returned as is, without the ApplyLinq view.
        If Not ci.Success Then Return ci
      End If


      ' Raised on cache hits too, whenever the served item is capped.
      If ci.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
      End If
      ' Narrows to the requested business. The cached item may have been fetched for all
      ' businesses.
      Return ci.ApplyLinq(TaxSelfEmploymentID)
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
End Class
End Namespace
